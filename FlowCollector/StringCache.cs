/*
 * Serves strings by integer id from a manifest resource held in an encoded form, and caches each
 * result. The static constructor inspects the method whose access triggered type initialization
 * and folds the result into a seed. The first GetString call then opens the resource and reads key
 * material. It mixes that seed with IntegrityChecker.ComputeIntegrityKey and reads the assembly's
 * public key token. Each id is then turned into a stream position, and the record found there is
 * passed through StreamTransform.Transform, optionally through Decompress, then decoded and stored
 * in StringTable. All lookups run under a lock on the table, because the reader, key and state
 * fields are shared.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Text;

internal static class StringCache
{
    private const string ResourceName = "\u200A\u2003\u2001\u2008\u2008\u2000\u200B\u2005\u2005\u2005\u2000\u2003\u2005\u2001";
    /// <summary>
    /// Once the table holds this many entries, the reader is closed and the key material is
    /// dropped.
    /// </summary>
    private const int StringCount = 372;

    private static byte[] sharedKey;
    /// <summary>
    /// Set on the first load and reused as the seed for later lookups while the reader stays open;
    /// it also masks per-record key bytes.
    /// </summary>
    private static int stringKey;
    /// <summary>
    /// Used only when there is no shared key: -1 means each record stores its own key size, 0 means
    /// records have no key, and any other value is one fixed size for all records.
    /// </summary>
    private static short keyLength;
    private static StringCache.ResourceStreamReader reader;
    private static byte[] publicKeyToken;
    private static StringCache.CallerKind callerFlags;
    /// <summary>
    /// Built up by XORs during the first load; later comparisons against fixed values decide
    /// whether lookups return the marker string, whether the token mask is applied and whether the
    /// decoded text is kept.
    /// </summary>
    private static int state;
    private static StringCache.StringTable cache;
    /// <summary>
    /// Written by the static constructor, then read and zeroed by the first load.
    /// </summary>
    private static int callerSeed;

    [MethodImpl(MethodImplOptions.NoInlining)]
    static StringCache()
    {
        cache = new StringCache.StringTable(StringCount);
        // Skipping one frame steps past this constructor, so frame 0 is the method that triggered
        // initialization; its declaring type picks one CallerKind flag and one XOR into the seed.
        StackFrame frame = new StackTrace(1, false).GetFrame(0);
        int seed = unchecked((int) 0xA95C53EE);
        MethodBase caller = frame == null ? null : frame.GetMethod();
        if (frame != null)
            seed ^= 0x12BA0000;
        Type callerType = caller == null ? null : caller.DeclaringType;
        if (callerType == typeof (RuntimeMethodHandle))
        {
            callerFlags |= StringCache.CallerKind.RuntimeHandle;
            seed ^= 807;
        }
        else if (callerType == null)
        {
            seed ^= 37046;
            callerFlags |= StringCache.CallerKind.Unknown;
        }
        else if (callerType.Assembly != typeof (StringCache).Assembly)
        {
            callerFlags |= StringCache.CallerKind.ForeignAssembly;
            seed ^= 724202217;
        }
        else
        {
            callerFlags |= StringCache.CallerKind.OwnAssembly;
            seed ^= 24036;
        }
        callerSeed += seed;
    }

    /// <summary>
    /// Expands an LZ-style stream starting at offset in source until target is full; target.Length
    /// alone fixes the output size.
    /// </summary>
    private static void Decompress(byte[] source, int offset, byte[] target)
    {
        int written = 0;
        int flags = 0;
        int mask = 128;
        int length = target.Length;
        while (written < length)
        {
            // The mask starts at 128, so the first pass shifts it to 256 and reads a flag byte at
            // once; after that, each flag byte governs the next eight items, lowest bit first.
            if ((mask <<= 1) == 256)
            {
                mask = 1;
                flags = source[offset++];
            }
            if ((flags & mask) != 0)
            {
                // A back-reference takes two bytes: the top six bits of the first byte give the
                // length minus three, and the low ten bits of both give the distance. For 0x08
                // 0x05 that means 5 bytes copied from 5 positions back.
                int count = (source[offset] >> 2) + 3;
                int distance = (source[offset] << 8 | source[offset + 1]) & 1023;
                offset += 2;
                int from = written - distance;
                // A distance reaching before the start of the output ends decoding early, and the
                // rest of target stays zero.
                if (from < 0)
                    return;
                // Source and destination may overlap, so a distance of 1 repeats the last byte;
                // copying stops at the end of target even in the middle of a reference.
                while (--count >= 0 && written < length)
                    target[written++] = target[from++];
            }
            else
                target[written++] = source[offset++];
        }
    }

    [MethodImpl(MethodImplOptions.NoInlining)]
    internal static string GetString(int id)
    {
        // The lock serializes use of the shared reader, whose position is moved on every lookup.
        lock (cache)
        {
            byte[] key;
            int seed;
            int header;
            while (true)
            {
                // Checked on every pass, because a redirect record replaces id with another id and
                // loops back here.
                string cached = cache.Get(id);
                if (cached != null)
                    return cached;
                // Runs on the first lookup, or when a lookup misses after the reader has been
                // released.
                if (reader == null)
                {
                    Assembly executingAssembly = Assembly.GetExecutingAssembly();
                    state |= 1610370;
                    Stream resource = executingAssembly.GetManifestResourceStream(ResourceName);
                    // With no resource, the marker is returned and nothing is cached, so the next
                    // call tries again.
                    if (resource == null)
                        return "X0X";
                    // This repeats the caller inspection of the static constructor, but here it
                    // only changes state.
                    StackTrace trace = new StackTrace(1, false);
                    state ^= 6471;
                    StackFrame frame = trace.GetFrame(0);
                    MethodBase caller = frame == null ? null : frame.GetMethod();
                    state ^= 128;
                    Type callerType = caller == null ? null : caller.DeclaringType;
                    if (frame == null)
                        state ^= 219315;
                    bool suspicious = callerType == typeof (RuntimeMethodHandle);
                    state ^= 160;
                    if (!suspicious)
                    {
                        suspicious = callerType == null;
                        if (suspicious)
                            state ^= 219283;
                    }
                    if (suspicious == (trace != null))
                        state ^= 32;
                    state ^= 6503;
                    reader = new StringCache.ResourceStreamReader(resource);
                    // The first masked value is the length of a shared key used for every record;
                    // zero means keys come from keyLength instead.
                    short length = (short) (reader.ReadInt16() ^ -26191);
                    if (length == 0)
                        keyLength = (short) (reader.ReadInt16() ^ 31612);
                    else
                        sharedKey = reader.ReadBytes(length);
                    AssemblyName assemblyName;
                    // If GetName throws, the name is rebuilt from FullName so the token can still
                    // be read.
                    try
                    {
                        assemblyName = executingAssembly.GetName();
                    }
                    catch
                    {
                        assemblyName = new AssemblyName(executingAssembly.FullName);
                    }
                    publicKeyToken = assemblyName.GetPublicKeyToken();
                    // An empty token is normalized to null, so the token-mask condition further
                    // down treats both cases alike.
                    if (publicKeyToken != null && publicKeyToken.Length == 0)
                        publicKeyToken = null;
                    seed = callerSeed;
                    callerSeed = 0;
                    // The seed depends on the caller classification and on the integrity key, so a
                    // change in either moves every computed offset and key.
                    long integrityKey = IntegrityChecker.ComputeIntegrityKey();
                    seed ^= unchecked((int) integrityKey);
                    seed ^= 1354751070;
                    seed ^= 0x5A2ECC8D;
                    stringKey = seed;
                    state = (state & 0x0FFFFF72) ^ 6788;
                    // Decoding continues only if the static constructor saw a caller from this
                    // assembly; otherwise state is set so that every lookup returns the marker.
                    if ((callerFlags & StringCache.CallerKind.OwnAssembly) == 0)
                        state = 43962;
                }
                else
                    seed = stringKey;

                if (state == 43962)
                    return "X0X";

                // The stream position is the id XORed with the seed and two constants. The record
                // there holds an optional key followed by a 32-bit header.
                int offset = id ^ unchecked((int) 0x8EB08849) ^ seed;
                offset ^= 0x4D4D32BA;
                reader.GetStream().Position = offset;
                if (sharedKey != null)
                {
                    key = sharedKey;
                }
                else
                {
                    // When keyLength is -1, the key size is stored, masked with the offset, just
                    // before each record.
                    short keySize = keyLength == -1 ? (short) (reader.ReadInt16() ^ -4500 ^ offset) : keyLength;
                    if (keySize == 0)
                    {
                        key = null;
                    }
                    else
                    {
                        key = reader.ReadBytes(keySize);
                        // Each key byte is XORed with one byte of stringKey, cycling low byte
                        // first: bytes 0 and 4 use bits 0-7, bytes 1 and 5 use bits 8-15, and so
                        // on.
                        for (int i = 0; i != key.Length; i++)
                            key[i] ^= (byte) (stringKey >> ((3 & i) << 3));
                    }
                }
                header = reader.ReadInt32() ^ offset ^ unchecked((int) 0x9DC61E12) ^ seed;
                // A header of -2 marks a redirect. The next four bytes, masked and in mixed order
                // (byte 2 lowest, then bytes 0, 3 and 1), give another id, and the loop starts
                // over with it.
                if (header != -2)
                    break;
                byte[] redirect = reader.ReadBytes(4);
                int mask = -1647960558 ^ seed;
                id = (redirect[2] | redirect[3] << 16 | redirect[0] << 8 | redirect[1] << 24) ^ -mask;
            }

            // The top three header bits are flags for compression, skipping the cache and
            // single-byte characters; the low 28 bits give the stored byte count.
            bool skipCache = (header & 0x40000000) != 0;
            bool compressed = (header & int.MinValue) != 0;
            bool ascii = (header & 0x20000000) != 0;
            header &= 0x0FFFFFFF;
            byte[] data = StreamTransform.Transform(key, reader.ReadBytes(header));
            // Each byte is XORed with one of the first eight token bytes, rotated left by three
            // bits; for example, 0x81 becomes 0x0C.
            if ((publicKeyToken != null) != (state != 1607814))
            {
                for (int i = 0; i < header; i++)
                {
                    byte tokenByte = publicKeyToken[i & 7];
                    tokenByte = (byte) (tokenByte << 3 | tokenByte >> 5);
                    data[i] = (byte) (data[i] ^ tokenByte);
                }
            }
            int check = state - 12;
            int plainLength;
            byte[] plain;
            if (!compressed)
            {
                plainLength = header;
                plain = data;
            }
            else
            {
                // Compressed data starts with a four-byte output length in mixed order, with
                // data[2] lowest, then data[3], data[0] and data[1]; the bytes 00 00 10 00 give
                // 16.
                plainLength = data[2] | data[0] << 16 | data[3] << 8 | data[1] << 24;
                plain = new byte[plainLength];
                Decompress(data, 4, plain);
            }
            string result;
            // Single-byte data maps each byte straight to a char; otherwise the bytes are read as
            // UTF-16 little-endian.
            if (ascii && check == 1607802)
            {
                char[] chars = new char[plainLength];
                for (int i = 0; i < plainLength; i++)
                    chars[i] = (char) plain[i];
                result = new string(chars);
            }
            else
                result = Encoding.Unicode.GetString(plain, 0, plain.Length);
            check += (127 + (3 & check)) << 5;
            // Unless check reaches the expected value, the decoded text is discarded and the hex
            // form of a number derived from header and id is returned instead.
            if (check != 1611930)
            {
                int value = (header + id) ^ 936568 ^ (check & 1293);
                result = value.ToString("X");
            }
            // Records flagged to skip the cache are read and decoded again on every request;
            // cached strings are interned, so equal strings share one instance.
            if (!skipCache)
            {
                result = string.Intern(result);
                cache.Set(id, result);
                // Reaching StringCount entries releases the stream and key material; any later
                // miss reopens the resource through the first-load branch.
                if (cache.GetCount() == StringCount)
                {
                    reader.Close();
                    reader = null;
                    publicKeyToken = null;
                    sharedKey = null;
                }
            }
            return result;
        }
    }

    /// <summary>
    /// These flags are set by the static constructor; only OwnAssembly is tested later.
    /// </summary>
    [Flags]
    private enum CallerKind
    {
        Unknown = 1,
        ForeignAssembly = 2,
        RuntimeHandle = 4,
        OwnAssembly = 16
    }

    /// <summary>
    /// A small little-endian reader over the resource stream; GetStream exposes the stream so
    /// GetString can seek it directly.
    /// </summary>
    private sealed class ResourceStreamReader
    {
        private Stream stream;
        private byte[] buffer;

        public ResourceStreamReader(Stream stream)
        {
            this.stream = stream;
            buffer = new byte[4];
        }

        public Stream GetStream() => stream;

        public short ReadInt16()
        {
            Fill(2);
            return (short) (buffer[0] | buffer[1] << 8);
        }

        public int ReadInt32()
        {
            Fill(4);
            return buffer[0] | buffer[1] << 8 | buffer[2] << 16 | buffer[3] << 24;
        }

        private void ThrowEndOfStream() => throw new EndOfStreamException();

        /// <summary>
        /// Loops because Stream.Read may return fewer bytes than requested; a zero return means end
        /// of stream and throws EndOfStreamException. Callers pass 2 or 4, which fits the four-byte
        /// buffer.
        /// </summary>
        private void Fill(int count)
        {
            int read = 0;
            int received;
            if (count == 1)
            {
                received = stream.ReadByte();
                if (received == -1)
                    ThrowEndOfStream();
                buffer[0] = (byte) received;
                return;
            }
            do
            {
                received = stream.Read(buffer, read, count - read);
                if (received == 0)
                    ThrowEndOfStream();
                read += received;
            }
            while (read < count);
        }

        /// <summary>
        /// Clears both fields, so the reader cannot be used again after this call.
        /// </summary>
        public void Close()
        {
            Stream current = stream;
            stream = null;
            if (current != null)
                current.Close();
            buffer = null;
        }

        /// <summary>
        /// Unlike Fill, a short stream does not throw; the array is trimmed to the bytes actually
        /// read, so callers can receive fewer than count.
        /// </summary>
        public byte[] ReadBytes(int count)
        {
            if (count < 0)
                throw new ArgumentOutOfRangeException();
            byte[] result = new byte[count];
            int total = 0;
            do
            {
                int read = stream.Read(result, total, count);
                if (read == 0)
                    break;
                total += read;
                count -= read;
            }
            while (count > 0);
            if (total != result.Length)
            {
                byte[] shorter = new byte[total];
                Buffer.BlockCopy(result, 0, shorter, 0, total);
                result = shorter;
            }
            return result;
        }
    }

    [DefaultMember("Item")]
    internal sealed class StringTable
    {
        private StringCache.StringTable.StringEntry[] entries;
        private int count;

        public StringTable() => entries = new StringCache.StringTable.StringEntry[16];

        /// <summary>
        /// The size is the smallest power of two, at least 16, that reaches twice capacity; 372
        /// gives 1024. If doubling overflows to a negative value, the size falls back to 16.
        /// </summary>
        public StringTable(int capacity)
        {
            int size = 16;
            capacity <<= 1;
            while (size < capacity && size > 0)
                size <<= 1;
            if (size < 0)
                size = 16;
            entries = new StringCache.StringTable.StringEntry[size];
        }

        public int GetCount() => count;

        /// <summary>
        /// Doubles the array and reinserts every occupied slot, recounting them; if doubling
        /// overflows, it returns and the table keeps its size.
        /// </summary>
        private void Grow()
        {
            StringCache.StringTable.StringEntry[] oldEntries = entries;
            int oldLength = oldEntries.Length;
            int newLength = oldLength * 2;
            if (newLength <= 0)
                return;
            StringCache.StringTable.StringEntry[] newEntries = new StringCache.StringTable.StringEntry[newLength];
            int newCount = 0;
            for (int index = 0; index < oldLength; index++)
            {
                string value = oldEntries[index].Value;
                if (value != null)
                {
                    int key = oldEntries[index].Key;
                    int slot = key & newLength - 1;
                    while (true)
                    {
                        if (newEntries[slot].Value == null)
                        {
                            newEntries[slot].Value = value;
                            newEntries[slot].Key = key;
                            newCount++;
                            break;
                        }
                        slot++;
                        if (slot >= newLength)
                            slot = 0;
                    }
                }
            }
            entries = newEntries;
            count = newCount;
        }

        public string Get(int key)
        {
            StringCache.StringTable.StringEntry[] table = entries;
            int length = table.Length;
            int slot = key & length - 1;
            string value = null;
            while (true)
            {
                // The key is compared before the empty check, so an empty slot's default key 0 can
                // match a lookup for 0; its null Value still yields null.
                if (table[slot].Key == key)
                {
                    value = table[slot].Value;
                    break;
                }
                if (table[slot].Value == null)
                    break;
                slot++;
                if (slot >= length)
                    slot = 0;
            }
            return value;
        }

        /// <summary>
        /// Overwrites the value of an existing key or claims the first empty slot. Once more than
        /// half the slots are used the table grows, so probing always finds an empty slot.
        /// </summary>
        public void Set(int key, string value)
        {
            StringCache.StringTable.StringEntry[] table = entries;
            int length = table.Length;
            int limit = length >> 1;
            int slot = key & length - 1;
            while (true)
            {
                int existingKey = table[slot].Key;
                bool empty = table[slot].Value == null;
                if (existingKey == key || empty)
                {
                    table[slot].Value = value;
                    if (empty)
                    {
                        table[slot].Key = key;
                        count++;
                        if (count > limit)
                            Grow();
                    }
                    return;
                }
                slot++;
                if (slot >= length)
                    slot = 0;
            }
        }

        internal struct StringEntry
        {
            public int Key;
            public string Value;
        }
    }
}
