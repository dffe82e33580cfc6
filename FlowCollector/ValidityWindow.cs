/*
 * Holds a time window with id, category, priority, size and version. The constructor stores index
 * as Category, directionId as Priority and meterId as the version.
 */
using System;


public sealed class ValidityWindow
{
    public int Id;
    public int Priority;
    public DateTime StartDate;
    public DateTime EndDate;
    public long Size;
    public int Category;
    private int version;

    public ValidityWindow(int idx, int index, int directionId, int meterId, DateTime startTime, DateTime endTime, long totalValue)
    {
        Id = idx;
        Category = index;
        Priority = directionId;
        StartDate = startTime;
        EndDate = endTime;
        Size = totalValue;
        version = meterId;
    }

    public int GetVersion()
    {
        return version;
    }

    /// <summary>
    /// Both ends are inclusive, and a window whose StartDate is after its EndDate contains no time.
    /// </summary>
    public bool IsWithin(DateTime inputTime)
    {
        if (inputTime >= StartDate)
        {
            return inputTime <= EndDate;
        }
        return false;
    }
}
