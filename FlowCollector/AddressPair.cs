/// <summary>
/// Holds two 32-bit ids compared field by field; the hash XORs both, so swapped pairs share a hash
/// yet stay unequal.
/// </summary>
public struct AddressPair
{
	public uint PrimaryId, SecondaryId;

	public override int GetHashCode()
	{
		return SecondaryId.GetHashCode() ^ PrimaryId.GetHashCode();
	}

	public override bool Equals(object obj)
	{
		if (!(obj is AddressPair))
			return false;
		AddressPair other = (AddressPair)obj;
		return SecondaryId == other.SecondaryId && PrimaryId == other.PrimaryId;
	}
}
