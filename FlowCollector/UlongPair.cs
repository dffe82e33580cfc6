/// <summary>
/// Holds two unsigned 64-bit totals; Add raises both by the same amount under a lock on the
/// instance, while the setters take no lock.
/// </summary>
public sealed class UlongPair
{
    private ulong low;
    private ulong high;

    public ulong GetLow() => low;

    public void SetLow(ulong value) => low = value;

    public ulong GetHigh() => high;

    public void SetHigh(ulong value) => high = value;

    public void Add(ulong value)
    {
        lock (this)
        {
            SetHigh(GetHigh() + value);
            SetLow(GetLow() + value);
        }
    }
}
