/// <summary>
/// Rewrites Data in place and returns the same array. Each byte is mixed with Seed[1], with the
/// previous input byte plus 3, and with one byte from a 16-bit generator value. That value is
/// refreshed every second byte from state built from Seed[0], Seed[2] and the data length, so Seed
/// needs at least three bytes.
/// </summary>
internal static class StreamTransform
{
    public static byte[] Transform(byte[] Seed, byte[] Data)
    {
        byte num = Seed[1];
        int length = Data.Length;
        byte num3 = (byte) ((length + 11) ^ (num + 7));
        uint num4 = (uint) (Seed[0] | (Seed[2] << 8)) + ((uint) num3 << 3);
        ushort num5 = 0;
        for (int i = 0; i < length; i++)
        {
            if ((i & 1) == 0)
            {
                num4 = unchecked((num4 * 0x343fdu) + 0x269ec3u);
                num5 = (ushort) (num4 >> 0x10);
            }
            byte num6 = (byte) num5;
            num5 = (ushort) (num5 >> 8);
            byte num7 = Data[i];
            Data[i] = (byte) (((num7 ^ num) ^ ((num3 + 3) & 0xff)) ^ num6);
            num3 = num7;
        }
        return Data;
    }
}
