/// <summary>
/// Holds a limit, the used amount and a rate
/// </summary>
public sealed class UsageLimit
{
    private int limit;
    private int used;
    private decimal rate;

    public UsageLimit( int limit, int used, decimal rate )
    {
        this.limit = limit;
        this.used = used;
        this.rate = rate;
    }

    public int Limit()
    {
        return limit;
    }

    public int Used()
    {
        return used;
    }

    public decimal Rate()
    {
        return rate;
    }
}
