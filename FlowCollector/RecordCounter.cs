/*
 * ByteSequence wraps a byte array with content-based equality and hashing for use as a dictionary
 * key. RecordCounter loads interface maps from spGetInterfaceMaps into two sorted lists keyed by
 * the same ID, one for input values and one for output values.
 */
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;

public struct ByteSequence
{
    public byte[] Bytes;
    private static int emptyCounter;

    public override int GetHashCode()
    {
        // An empty sequence gets a new hash on every call, and Equals never matches an empty
        // sequence, so an empty key never finds an existing entry.
        if (Bytes.Length == 0)
        {
            if (emptyCounter == int.MaxValue)
            {
                emptyCounter = 0;
            }
            return emptyCounter++;
        }
        int hash = 0;
        foreach (byte b in Bytes)
        {
            // Multiplication binds tighter than XOR, so each step is (hash * 31) ^ b. For bytes
            // {1, 2} the hash goes to 1, then 31 ^ 2 = 29.
            hash = hash * 31 ^ b;
        }
        return hash;
    }

    public override bool Equals(object obj)
    {
        ByteSequence other = (ByteSequence)obj;
        if (other.Bytes.Length == 0)
        {
            return false;
        }
        if (other.Bytes.Length != Bytes.Length)
        {
            return false;
        }
        for (int i = 0; i < Bytes.Length; i++)
        {
            if (Bytes[i] != other.Bytes[i])
            {
                return false;
            }
        }
        return true;
    }
}

public sealed class RecordCounter
{

    private SortedList<int, int> cacheIN = new SortedList<int, int>();
    private SortedList<int, int> cacheOUT = new SortedList<int, int>();

    public RecordCounter()
    {
    }

    /// <summary>
    /// Returns 0 on success and 1 on any failure, such as a duplicate ID, which makes Add throw.
    /// Both lists are cleared first and may hold a partial load after a failure.
    /// </summary>
    public int LoadInterfaceMaps(SqlConnection connection)
    {
        try
        {
            cacheIN.Clear();
            cacheOUT.Clear();
            SqlCommand cmd = StoredProcedureFactory.CreateCommand(connection, "[FlowCollector].[spGetInterfaceMaps]", true);
            using (SqlDataReader reader = cmd.ExecuteReader())
            {
                while (reader.Read())
                {
                    // Column 0 is the ID, column 1 the input value and column 2 the output value.
                    cacheIN.Add(reader.GetInt32(0), reader.GetInt32(1));
                    cacheOUT.Add(reader.GetInt32(0), reader.GetInt32(2));
                }
            }
        }
        catch
        {
            return 1;
        }
        return 0;
    }

    public int GetInputIndex(int id)
    {
        int result = -1;
        // Unknown ids return -1.
        if (!cacheIN.TryGetValue(id, out result))
            result = -1;
        return result;
    }

    public int GetOutputIndex(int id)
    {
        int result = 0;
        // Unknown IDs return 0 here, not -1 as in GetInputIndex.
        cacheOUT.TryGetValue(id, out result);
        return result;
    }

}
