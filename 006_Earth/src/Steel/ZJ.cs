/*
 * Packs a value of 0 to 127, with an optional extra half, into one byte and converts it to and
 * from strings, floats and ints. The low seven bits hold the whole part and the top bit (0x80)
 * marks an added .5. Every conversion into a ZJ passes through one of the two private
 * constructors, and every conversion out reads those two bit fields. Write and Read move the raw
 * byte, flag included, through late-bound ReadByte/WriteByte calls on any object.
 */
using System;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System.Runtime.CompilerServices;

namespace Earth.Steel
{
    public struct ZJ
    {
        /// <summary>
        /// Low seven bits are the whole part and bit 0x80 is the half flag; a zero whole part
        /// always reads as zero, whatever the flag.
        /// </summary>
        byte V;

        [MethodImpl(MethodImplOptions.NoInlining)]
        ZJ(int v)
        {
            // Only the low seven bits are kept, so 130 becomes 2 and no half flag is set.
            V = (byte)(v & 0x7F);
        }
        [MethodImpl(MethodImplOptions.NoInlining)]
        ZJ(double v)
        {
            var n = Math.Truncate(v);
            // A value whose whole part is zero is stored as plain zero, so 0.7 gives 0.
            if (n == 0)
            {
                V = 0;
                return;
            }
            v -= n;
            V = (byte)((int)n & 0x7F);
            // The fraction is rounded to a half: 12.4 gives 12 with the flag (byte 140, shown as
            // "12.5"), while 12.2 gives plain 12.
            if (v > 0.3f) V |= 0x80;
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        static ZJ NewZJ(string v)
        {
            // Conversion.Val reads the leading number of the string, so "12.5abc" gives 12.5 and
            // text with no leading number gives 0.
            return new ZJ(Conversion.Val(v));
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        int ToInt32()
        {
            return V & 0x7F;
        }
        [MethodImpl(MethodImplOptions.NoInlining)]
        float ToFloat()
        {
            float f = V & 0x7F;
            if (f == 0.0f) return 0.0f;
            // The flag adds 0.5, so byte 140 returns 12.5f.
            if ((V & 0x80) > 0) f += 0.5f;
            return f;
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public static implicit operator ZJ(string v)
        {
            return ZJ.NewZJ(v);
        }
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static implicit operator string(ZJ v)
        {
            return v.ToString();
        }
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static explicit operator float(ZJ z)
        {
            return z.ToFloat();
        }
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static explicit operator ZJ(float z)
        {
            return new ZJ((double)z);
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public static explicit operator int(ZJ z)
        {
            return z.ToInt32();
        }
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static explicit operator ZJ(int z)
        {
            return new ZJ(z);
        }
        [MethodImpl(MethodImplOptions.NoInlining)]
        public override string ToString()
        {
            int i = V & 0x7F;
            // A zero whole part returns this fixed string even when the half flag is set.
            if (i == 0) return "一0";
            if ((V & 0x80) == 0) return i.ToString();
            return i + ".5";
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public static bool operator ==(ZJ j1, ZJ j2)
        {
            return j1.V == j2.V;
        }
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static bool operator !=(ZJ j1, ZJ j2)
        {
            return j1.V != j2.V;
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public static bool operator ==(ZJ j1, float j2)
        {
            // The float is first rounded through the double constructor, so a ZJ of 12.5 equals
            // 12.4f.
            return new ZJ((double)j2) == j1;
        }
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static bool operator !=(ZJ j1, float j2)
        {
            return new ZJ((double)j2) != j1;
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public static bool operator ==(ZJ j1, int j2)
        {
            // Only the whole part is compared, so a ZJ of 12.5 equals the int 12.
            return j2 == j1.ToInt32();
        }
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static bool operator !=(ZJ j1, int j2)
        {
            return j2 != j1.ToInt32();
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public override bool Equals(object obj)
        {
            if (!(obj is ZJ)) return false;
            var v = (ZJ)obj;
            return v == this;
        }
        [MethodImpl(MethodImplOptions.NoInlining)]
        public override int GetHashCode()
        {
            // Hashes the same byte that == compares, so equal values share a hash code.
            return V.GetHashCode();
        }
        public bool isZero
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get { return (V & 0x7f) == 0; }
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public void Write(object f)
        {
            // Writes the raw byte, half flag included, so Read gets back exactly the same value.
            NewLateBinding.LateCall(f, null, "WriteByte", new object[] { V }, null, null, null, true);
        }
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static ZJ Read(object f)
        {
            var v = Conversions.ToByte(NewLateBinding.LateGet(f, null, "ReadByte", null, null, null, null));
            return new ZJ { V = v };
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public static float Koujian(int angle)
        {
            // The sign of the angle is dropped, so -90 is handled as 90 and returns -2.0.
            if (angle < 0) angle = -angle;
            if (angle < 25) return 0.0f;
            if (angle < 40) return -0.35f;
            if (angle < 55) return -0.5f;
            if (angle < 80) return -0.85f;
            if (angle < 100) return -2.0f;
            if (angle < 120) return 2.0f;
            if (angle < 140) return 3;
            return 4;
        }

    }
}
