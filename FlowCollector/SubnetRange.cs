/*
 * Describes an inclusive address range with an index, a priority and a zone. It tests whether an
 * address falls inside and can sort ranges so that narrower ones come first.
 */
using System;
using System.Collections.Generic;

internal sealed class SubnetRange
{
    public int index;
    public uint startAddress;
    public uint endAddress;
    public int priority;
    public int zone;

    public SubnetRange(int index, uint startAddress, uint endAddress, int priority, int zone)
    {
        this.index = index;
        this.startAddress = startAddress;
        this.endAddress = endAddress;
        this.priority = priority;
        this.zone = zone;
    }

    public bool Contains(uint address)
    {
        // Both ends count: a range from 100 to 200 contains 100 and 200 but not 201.
        if (address < this.startAddress)
        {
            return false;
        }
        return address <= this.endAddress;
    }

    public Ipv4Address ToRecord()
    {
        // Only the start address goes into the record, so the end of the range is not carried
        // over.
        return new Ipv4Address(this.startAddress, this.priority, this.zone, false);
    }

    public override string ToString()
    {
        return string.Format(StringCache.GetString(888334028), this.index, AddressHelpers.IPv4ToString(this.startAddress), AddressHelpers.IPv4ToString(this.endAddress));
    }

    public sealed class SubnetRangeComparer : IComparer<SubnetRange>
    {
        int IComparer<SubnetRange>.Compare(SubnetRange x, SubnetRange y)
        {
            // Ranges are ordered by width, end minus start: 100–355 (width 255) sorts before
            // 0–65535 (width 65535). Equal widths fall back to the lower start address first.
            long xSize = Math.Abs((long) (x.endAddress - x.startAddress));
            long ySize = Math.Abs((long) (y.endAddress - y.startAddress));
            if (xSize > ySize)
            {
                return 1;
            }
            if (xSize < ySize)
            {
                return -1;
            }
            return x.startAddress.CompareTo(y.startAddress);
        }
    }
}
