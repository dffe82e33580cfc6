/*
 * Derives a 64-bit key from the assembly's public key token, its simple name and the metadata
 * tokens of nested helper types. The key is kept XTEA-encrypted in one shared KeyCipher, and
 * ApplyMask uses it to XOR-mask byte arrays in place. ComputeIntegrityKey derives and caches the
 * key when the stored value decrypts to 0, and ApplyMask obtains the key through it.
 * ComputeIntegrityKey, ApplyMask, Decrypt and Encrypt each first require a caller from this
 * assembly and an accepted stack frame three levels up. If that check fails, they return 0 or a
 * fixed value, or do nothing. Messages beside it lazily creates one ResourceManager and reads
 * strings and bitmaps by names fetched from StringCache.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Text;

internal static class IntegrityChecker
{
    /// <summary>
    /// One shared instance holds the key only in encrypted form, and ComputeIntegrityKey locks on
    /// it so that only one thread at a time decrypts, derives and stores the key.
    /// </summary>
    static IntegrityChecker.KeyCipher keyStore = new IntegrityChecker.KeyCipher();

    /// <summary>
    /// NoInlining keeps GetCallingAssembly and the frame count in CheckCallerFrame accurate; an
    /// inlined copy would shift the frames being inspected.
    /// </summary>
    [MethodImpl(MethodImplOptions.NoInlining)]
    internal static long ComputeIntegrityKey()
    {
        long l;
        // Callers outside this assembly, or whose frame check fails, get 0 instead of the key.
        if (Assembly.GetCallingAssembly() != typeof(IntegrityChecker).Assembly)
        {
            return 0;
        }
        if (!IsTrustedCaller())
        {
            return 0;
        }
        lock (keyStore)
        {
            l = keyStore.Decrypt();
            // A decrypted value of 0 triggers derivation; any other value is returned as the
            // cached key.
            if (l == 0)
            {
                // No key stored yet
                // Retrieve the assembly and create a key
                Assembly ass = Assembly.GetExecutingAssembly();
                List<byte> list = new List<byte>();
                AssemblyName assName;
                try
                {
                    // If GetName throws, the name and token are parsed from FullName instead.
                    assName = ass.GetName();
                }
                catch
                {
                    assName = new AssemblyName(ass.FullName);
                }
                byte[] key = assName.GetPublicKeyToken();
                // An empty token is treated like a missing one, so an assembly without a strong
                // name contributes only its name bytes.
                if (key != null && key.Length == 0)
                {
                    key = null;
                }
                if (key != null)
                {
                    list.AddRange(key);
                }
                list.AddRange(Encoding.Unicode.GetBytes(assName.Name));
                int typeToken;
                typeToken = GetTypeToken(typeof(IntegrityChecker));
                int seed;
                seed = SeedMixerD.ComputeSeed();
                // Eight bytes interleave the type token and the seed, alternating between them in
                // a fixed byte order; changing the order or either value changes the key.
                list.Add((byte)(typeToken >> 0x18));
                list.Add((byte)(seed >> 0x10));
                list.Add((byte)(typeToken >> 0x08));
                list.Add((byte)(seed >> 0x00));
                list.Add((byte)(typeToken >> 0x10));
                list.Add((byte)(seed >> 0x08));
                list.Add((byte)(typeToken >> 0x00));
                list.Add((byte)(seed >> 0x18));
                int count = list.Count;
                ulong val = 0;
                // Each byte is added and mixed in turn. Example for a single byte 1: val = 1, then
                // 1 + (1 << 20) = 1048577, then 1048577 ^ (1048577 >> 12) = 1048577 ^ 256 =
                // 1048833.
                for (int n = 0; n != count; ++n)
                {
                    val += list[n];
                    val += val << 20;
                    val ^= val >> 12;
                    // Each consumed byte is overwritten with 0 so the key material does not remain
                    // in the list.
                    list[n] = 0;
                }
                // A final shift-and-add round spreads the influence of the last bytes into both
                // higher and lower bits before the fixed XOR.
                val += val << 0x6;
                val ^= val >> 0x16;
                val += val << 0x1e;
                l = unchecked((long)(val));
                l ^= -8061861690599579422L;
                // Storing the encrypted key lets later calls return it without recomputing, as
                // long as it is not 0.
                keyStore.Encrypt(l);
            }
        }
        return l;
    }


    /// <summary>
    /// XORs every byte of data in place with a keyed, position-dependent mask, so applying it twice
    /// with the same key restores the original bytes. A null array throws when its length is read,
    /// and a failed caller check leaves data unchanged.
    /// </summary>
    [MethodImpl(MethodImplOptions.NoInlining)]
    internal static void ApplyMask(byte[] data)
    {
        if (Assembly.GetCallingAssembly() != typeof(IntegrityChecker).Assembly)
        {
            return;
        }
        if (!IsTrustedCaller())
        {
            return;
        }
        long keyValue = ComputeIntegrityKey();
        // Key bytes are taken from bits 0-7, 40-47, 56-63, 48-55, 32-39, 24-31, 16-23 and 8-15 of
        // the key, in that order.
        byte[] key = new byte[] { unchecked((byte)keyValue),
             unchecked((byte)((keyValue >> 40))),
            unchecked((byte)((keyValue >> 56))),
             unchecked((byte)((keyValue >> 48))),
            unchecked((byte)((keyValue >> 32))),
             unchecked((byte)((keyValue >> 24))),
             unchecked((byte)((keyValue >> 16))),
            unchecked((byte)((keyValue >> 8)))
       };
        for (int n = 0, nn = data.Length; n != nn; ++n)
        {
            // The mask byte is key[n mod 8] plus n, truncated to 8 bits. Example: key[1] = 0x10 at
            // n = 9 gives 0x19; at n = 300, key[4] = 0xF0 gives (0xF0 + 300) & 0xFF = 0x1C.
            data[n] ^= unchecked((byte)(key[n & 7] + n));
        }
    }

    [MethodImpl(MethodImplOptions.NoInlining)]
    private static bool IsTrustedCaller()
    {
        return CheckCallerFrame();
    }


    /// <summary>
    /// Frame 0 is this method, frame 1 IsTrustedCaller, frame 2 the guarded method and frame 3
    /// whoever called it. NoInlining on these methods keeps that layout.
    /// </summary>
    [MethodImpl(MethodImplOptions.NoInlining)]
    private static bool CheckCallerFrame()
    {
        StackTrace stackTrace = new StackTrace();
        StackFrame stackFrame = stackTrace.GetFrame(3);
        MethodBase methodBase = stackFrame == null ? null : stackFrame.GetMethod();
        Type declaringType = methodBase == null ? null : methodBase.DeclaringType;
        // A missing frame, a method without a declaring type, a frame declared by
        // RuntimeMethodHandle, or a type from another assembly all fail the check.
        if (declaringType == typeof(RuntimeMethodHandle))
        {
            return false;
        }
        if (declaringType == null)
        {
            return false;
        }
        if (declaringType.Assembly != typeof(IntegrityChecker).Assembly)
        {
            return false;
        }
        return true;
    }


    /// <summary>
    /// A metadata token is set when the assembly is built, so every value derived from these tokens
    /// can change when the assembly is rebuilt with other types.
    /// </summary>
    private static int GetTypeToken(Type target)
    {
        return target.MetadataToken;
    }

    /// <summary>
    /// The nested mixers build the seed only from metadata tokens, fixed constants and each other.
    /// SeedMixerD calls SeedMixerB, SeedMixerB calls SeedMixerE, SeedMixerE calls SeedMixerA and
    /// SeedMixerF, SeedMixerA calls SeedMixerF, SeedMixerF calls SeedMixerC, and SeedMixerC uses
    /// tokens alone, so the chain ends without a cycle.
    /// </summary>
    private sealed class SeedMixerA
    {
        [MethodImpl(MethodImplOptions.NoInlining)]
        internal static int ComputeHashA()
        {
            return unchecked(IntegrityChecker.MixerOps.MixThird(IntegrityChecker.MixerOps.MixFirst((IntegrityChecker.SeedMixerF.ComputeBase()) ^ 527758446,
            IntegrityChecker.GetTypeToken(typeof(IntegrityChecker.SeedMixerC))), IntegrityChecker.MixerOps.MixSecond(IntegrityChecker.GetTypeToken(typeof(IntegrityChecker.SeedMixerD)) ^ IntegrityChecker.GetTypeToken(typeof(IntegrityChecker.SeedMixerB)), 1340720300)));
        }
    }
    private sealed class SeedMixerB
    {
        [MethodImpl(MethodImplOptions.NoInlining)]
        internal static int ComputeOffset()
        {
            return IntegrityChecker.MixerOps.MixFirst(IntegrityChecker.GetTypeToken(typeof(IntegrityChecker.SeedMixerB)), IntegrityChecker.MixerOps.MixThird(IntegrityChecker.MixerOps.MixSecond(IntegrityChecker.GetTypeToken(typeof(IntegrityChecker.SeedMixerE)), IntegrityChecker.GetTypeToken(typeof(IntegrityChecker.SeedMixerD))),
           IntegrityChecker.MixerOps.MixThird(IntegrityChecker.GetTypeToken(typeof(IntegrityChecker.SeedMixerA)) ^ -1888894955, IntegrityChecker.SeedMixerE.ComputeMask())));
        }

    }
    private static class MixerOps
    {
        internal static int MixFirst(int first, int second)
        {
            return unchecked(first ^ (second - 1946381732));
        }

        internal static int MixSecond(int first, int second)
        {
            return unchecked((first - 2095673229) ^ (second + 1758304575));
        }

        internal static int MixThird(int first, int second)
        {
            return unchecked(first ^ ((second + 240333443) ^ (first - second)));
        }
    }
    private sealed class SeedMixerC
    {
        [MethodImpl(MethodImplOptions.NoInlining)]
        internal static int ComputeCheck()
        {
            return IntegrityChecker.MixerOps.MixThird(IntegrityChecker.GetTypeToken(typeof(IntegrityChecker.SeedMixerC)), IntegrityChecker.MixerOps.MixFirst(IntegrityChecker.GetTypeToken(typeof(IntegrityChecker.SeedMixerD)), IntegrityChecker.MixerOps.MixSecond(IntegrityChecker.GetTypeToken(typeof(IntegrityChecker.SeedMixerF)),
            IntegrityChecker.MixerOps.MixThird(IntegrityChecker.GetTypeToken(typeof(IntegrityChecker.SeedMixerA)), IntegrityChecker.MixerOps.MixFirst(IntegrityChecker.GetTypeToken(typeof(IntegrityChecker.SeedMixerE)), IntegrityChecker.GetTypeToken(typeof(IntegrityChecker.SeedMixerB)))))));
        }

    }
    private sealed class SeedMixerD
    {
        [MethodImpl(MethodImplOptions.NoInlining)]
        internal static int ComputeSeed()
        {
            return IntegrityChecker.MixerOps.MixThird(IntegrityChecker.MixerOps.MixSecond(IntegrityChecker.GetTypeToken(typeof(IntegrityChecker.SeedMixerF)), IntegrityChecker.MixerOps.MixThird(IntegrityChecker.GetTypeToken(typeof(IntegrityChecker.SeedMixerD)),
            IntegrityChecker.GetTypeToken(typeof(IntegrityChecker.SeedMixerE)))), IntegrityChecker.SeedMixerB.ComputeOffset());
        }

    }
    private sealed class SeedMixerE
    {
        [MethodImpl(MethodImplOptions.NoInlining)]
        internal static int ComputeMask()
        {
            return IntegrityChecker.MixerOps.MixSecond(IntegrityChecker.MixerOps.MixSecond(IntegrityChecker.SeedMixerA.ComputeHashA(), IntegrityChecker.MixerOps.MixFirst(IntegrityChecker.GetTypeToken(typeof(IntegrityChecker.SeedMixerE))
           , IntegrityChecker.SeedMixerF.ComputeBase())), IntegrityChecker.GetTypeToken(typeof(IntegrityChecker.SeedMixerB)));
        }

    }
    private sealed class SeedMixerF
    {
        [MethodImpl(MethodImplOptions.NoInlining)]
        internal static int ComputeBase()
        {
            return IntegrityChecker.MixerOps.MixFirst(IntegrityChecker.GetTypeToken(typeof(IntegrityChecker.SeedMixerA)), IntegrityChecker.GetTypeToken(typeof(IntegrityChecker.SeedMixerC)) ^ IntegrityChecker.MixerOps.MixSecond
                (IntegrityChecker.GetTypeToken(typeof(IntegrityChecker.SeedMixerF)), IntegrityChecker.MixerOps.MixThird(IntegrityChecker.GetTypeToken(typeof(IntegrityChecker.SeedMixerB)), IntegrityChecker.SeedMixerC.ComputeCheck())));
        }

    }
    /// <summary>
    /// Keeps a 64-bit value as two encrypted 32-bit halves using XTEA with a fixed 128-bit key.
    /// Before any Encrypt both halves are 0, and Decrypt returns the decryption of that zero block.
    /// </summary>
    private sealed class KeyCipher
    {
        private int storedLow;
        private int storedHigh;

        [MethodImpl(MethodImplOptions.NoInlining)]
        internal long Decrypt()
        {
            if (Assembly.GetCallingAssembly() != typeof(IntegrityChecker.KeyCipher).Assembly)
            {
                // A failed caller check yields the fixed value 2918384 rather than the stored
                // value.
                return 2918384L;
            }
            if (!IntegrityChecker.IsTrustedCaller())
            {
                return 2918384L;
            }
            // These four key words must match the ones in Encrypt exactly, or Decrypt no longer
            // inverts it.
            int[] arr = new int[] { 0x01010101, 0x02020202, 0x03030303, 0x04040404 };

            int y = storedLow;
            int z = storedHigh;
            int delta = unchecked((int)0x9E3779B9);
            // The starting sum is 32 times delta wrapped to 32 bits, the value the sum in Encrypt
            // reaches after its 32 rounds. The rounds then undo those of Encrypt in reverse order.
            int sum = unchecked((int)0xC6EF3720);

            unchecked
            {
                for (int n = 0; n != 32; n++)
                {
                    z -= (((y << 0x4) ^ (y >> 5)) + y) ^ (sum + arr[(sum >> 0xB) & 3]);
                    sum -= delta;
                    y -= (((z << 0x4) ^ (z >> 5)) + z) ^ (sum + arr[sum & 3]);
                }

                for (int n = 0; n != 4; ++n)
                {
                    arr[n] = 0;
                }

                ulong ret = (ulong)(z) << 32;
                // Casting y through uint keeps its sign from filling the high half. Example: y =
                // -1 gives low bits 0xFFFFFFFF with z intact, while a plain widening would set all
                // 64 bits.
                ret |= (uint)y;
                return (long)(ret);
            }
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        internal void Encrypt(long value)
        {
            if (Assembly.GetCallingAssembly() != typeof(IntegrityChecker.KeyCipher).Assembly)
            {
                return;
            }
            if (!IntegrityChecker.IsTrustedCaller())
            {
                return;
            }
            int[] arr = new int[] { 0x01010101, 0x02020202, 0x03030303, 0x04040404 };
            int delta = unchecked((int)0x9E3779B9);
            unchecked
            {
                int v0 = (int)value;
                // The low 32 bits become v0 and the high 32 bits v1; Decrypt reassembles them with
                // z as the high half.
                int v1 = (int)(value >> 32);
                int sum = 0;
                for (int n = 0; n != 32; n++)
                {
                    v0 += (v1 << 4 ^ v1 >> 5) + v1 ^ (sum + arr[sum & 3]);
                    sum += delta;
                    v1 += (v0 << 4 ^ v0 >> 5) + v0 ^ (sum + arr[sum >> 11 & 3]);
                }
                for (int n = 0; n != 4; ++n)
                {
                    arr[n] = 0;
                }
                storedLow = v0;
                storedHigh = v1;
            }
        }
    }
}


/// <summary>
/// Strongly typed accessor for the assembly's resources; each getter looks up its resource name
/// through StringCache and reads it with resourceCulture.
/// </summary>
[global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
[global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0")]
internal sealed class Messages
{
    private static global::System.Resources.ResourceManager resourceMan;
    private static global::System.Globalization.CultureInfo resourceCulture;

    [global::System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")]
    internal static global::System.Resources.ResourceManager GetResourceManager()
    {
        // The manager is created on first use without locking; concurrent first calls may each
        // build one, and the last assignment is kept.
        if ((object.ReferenceEquals(resourceMan, null)))
        {
            global::System.Resources.ResourceManager temp = new global::System.Resources.ResourceManager(StringCache.GetString(888336865), typeof(Messages).Assembly);
            resourceMan = temp;
        }
        return resourceMan;
    }

    [global::System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")]
    internal static global::System.Globalization.CultureInfo GetCulture()
    {
        return resourceCulture;
    }

    [global::System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")]
    internal static void SetCulture(global::System.Globalization.CultureInfo value)
    {
        // A null culture, which is the initial value, makes ResourceManager use the current UI
        // culture on each lookup.
        resourceCulture = value;
    }

    internal static string GetMessage01()
    {
        return GetResourceManager().GetString(StringCache.GetString(888336785), resourceCulture);
    }

    internal static string GetMessage02()
    {
        return GetResourceManager().GetString(StringCache.GetString(888336824), resourceCulture);
    }

    internal static string GetMessage03()
    {
        return GetResourceManager().GetString(StringCache.GetString(888336727), resourceCulture);
    }

    internal static string GetMessage04()
    {
        return GetResourceManager().GetString(StringCache.GetString(888336755), resourceCulture);
    }

    internal static string GetMessage05()
    {
        return GetResourceManager().GetString(StringCache.GetString(888336658), resourceCulture);
    }

    internal static string GetMessage06()
    {
        return GetResourceManager().GetString(StringCache.GetString(888334681), resourceCulture);
    }

    internal static string GetMessage07()
    {
        return GetResourceManager().GetString(StringCache.GetString(888334698), resourceCulture);
    }

    internal static string GetMessage08()
    {
        return GetResourceManager().GetString(StringCache.GetString(888336687), resourceCulture);
    }

    internal static string GetMessage09()
    {
        return GetResourceManager().GetString(StringCache.GetString(888334715), resourceCulture);
    }

    internal static string GetMessage10()
    {
        return GetResourceManager().GetString(StringCache.GetString(888334600), resourceCulture);
    }

    internal static string GetMessage11()
    {
        return GetResourceManager().GetString(StringCache.GetString(888334616), resourceCulture);
    }

    internal static string GetMessage12()
    {
        return GetResourceManager().GetString(StringCache.GetString(888334629), resourceCulture);
    }

    internal static string GetMessage13()
    {
        return GetResourceManager().GetString(StringCache.GetString(888334643), resourceCulture);
    }

    internal static global::System.Drawing.Bitmap GetImage1()
    {
        // GetObject returns null for a missing resource, which the cast passes through; any object
        // that is not a Bitmap throws InvalidCastException.
        object obj = GetResourceManager().GetObject(StringCache.GetString(888337109), resourceCulture);
        return ((global::System.Drawing.Bitmap)(obj));
    }

    internal static string GetMessage14()
    {
        return GetResourceManager().GetString(StringCache.GetString(888335043), resourceCulture);
    }

    internal static string GetMessage15()
    {
        return GetResourceManager().GetString(StringCache.GetString(888335054), resourceCulture);
    }

    internal static string GetMessage16()
    {
        return GetResourceManager().GetString(StringCache.GetString(888335069), resourceCulture);
    }

    internal static global::System.Drawing.Bitmap GetImage2()
    {
        object obj = GetResourceManager().GetObject(StringCache.GetString(888337121), resourceCulture);
        return ((global::System.Drawing.Bitmap)(obj));
    }
}
