/*
 * Holds one assignment's fields, set once by the constructor and read back through one getter per
 * field. No member changes a field afterwards, so an instance keeps the values it was built with.
 */
using System;

/// <summary>
/// Immutable record of one collector assignment, as pCollectorLoadScheduledTimes lists it.
/// </summary>
public sealed class OrderRecord
{
    private int assignmentId;
    private int collectorId;
    private int collectorGroupId;
    private DateTime startDate;
    private DateTime endDate;
    private string weekDays;
    private int exporterId;
    private decimal factor;

    //constructor
    public OrderRecord(int id, int collectorId, int collectorGroupId, DateTime startDate, DateTime endDate, string weekDays,
                        int exporterId, decimal factor)
    {
        // The parameter is named id, so only this field is assigned without the this. prefix. The
        // others need it because their parameters share the field names.
        assignmentId = id;
        this.collectorId = collectorId;
        this.collectorGroupId = collectorGroupId;
        this.startDate = startDate;
        this.endDate = endDate;
        // Stored as given, with no parsing or null check. GetWeekDays returns the same reference.
        this.weekDays = weekDays;
        this.exporterId = exporterId;
        this.factor = factor;

    }
    public int GetAssignmentId()
    {
        return assignmentId;
    }

    public int GetCollectorId()
    {
        return collectorId;
    }

    public int GetCollectorGroupId()
    {
        return collectorGroupId;
    }

    public DateTime GetStartDate()
    {
        return startDate;
    }

    public DateTime GetEndDate()
    {
        return endDate;
    }

    public string GetWeekDays()
    {
        return weekDays;
    }

    public int GetExporterId()
    {
        return exporterId;
    }

    public decimal GetFactor()
    {
        return factor;
    }
}
