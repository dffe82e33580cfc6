/// <summary>
/// Immutable record: one row of dbo.Agent (ID, Name, Rank, Direction, Active, MaxRecords), as
/// DeviceChecker reads it.
/// </summary>
public sealed class ItemInfo
{
    private int id;
    private string name;
    private int rank;
    private int direction;
    private bool active;
    private int maxRecords;
    public ItemInfo(int id, string name, int rank, int direction, bool active, int maxRecords)
    {
        this.id = id;
        this.name = name;
        this.rank = rank;
        this.direction = direction;
        this.active = active;
        this.maxRecords = maxRecords;
    }
    public int GetId()
    {
        return id;
    }

    public string GetName()
    {
        return name;
    }

    public int GetRank()
    {
        return rank;
    }

    public int GetDirection()
    {
        return direction;
    }

    public bool IsActive()
    {
        return active;
    }

    public int GetMaxRecords()
    {
        return maxRecords;
    }
}
