/// <summary>
/// Immutable record. The getters map constructor fields under different names: ip is returned by
/// GetRank, port by GetSize, and maxRecord by GetLevel.
/// </summary>
public sealed class ItemInfo
{
    private int index;
    private string fileName;
    private int ip;
    private int port;
    private bool use;
    private int maxRecord;
    public ItemInfo(int index, string fileName, int ip, int port, bool use, int maxRecord)
    {
        this.index = index;
        this.fileName = fileName;
        this.ip = ip;
        this.port = port;
        this.use = use;
        this.maxRecord = maxRecord;
    }
    public int GetNumber()
    {
        return index;
    }

    public string GetTitle()
    {
        return fileName;
    }

    public int GetRank()
    {
        return ip;
    }

    public int GetSize()
    {
        return port;
    }

    public bool IsActive()
    {
        return use;
    }

    public int GetLevel()
    {
        return maxRecord;
    }
}
