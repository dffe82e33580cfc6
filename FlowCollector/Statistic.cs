/// <summary>
/// Holds an int, an unsigned 64-bit total and a float ratio set at construction. Only the int can
/// be changed afterwards, through SetCount, while the other two stay fixed for the object's life.
/// </summary>
public sealed class Statistic
{
    private int count;
    private ulong total;
    private float ratio;

    public Statistic(int agent_id, ulong data_sent, float time_multiplier)
    {
        this.count = agent_id;
        this.total = data_sent;
        this.ratio = time_multiplier;
    }

    public int GetCount()
    {
        return this.count;
    }

    public void SetCount(int id)
    {
        this.count = id;
    }

    public ulong GetTotal()
    {
        return this.total;
    }

    public float GetRatio()
    {
        return this.ratio;
    }
}
