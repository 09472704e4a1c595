/*
 * Parses, compares, formats and serialises a value made of an unsigned count, a JB and a ZJ. Text
 * goes in through Extract or the implicit string conversion. The value goes back out through
 * ToString and RepString, or to a stream-like object through Write, and Read rebuilds it from the
 * same field order. A zero count or a zero ZJ marks the value as empty, and the formatting members
 * then return an empty string.
 */
using System;
using System.Text.RegularExpressions;
using System.Runtime.CompilerServices;
using Microsoft.VisualBasic.CompilerServices;

namespace Earth.Steel
{
    public struct SLJBZJ
    {
        /// <summary>
        /// IsEmpty, ToString and RepString all treat a zero here or in m_zj as empty.
        /// </summary>
        ushort m_sl;
        JB m_jb;
        ZJ m_zj;

        [MethodImpl(MethodImplOptions.NoInlining)]
        public SLJBZJ(ushort sl, JB jb, ZJ zj)
        {
            this.m_sl = sl;
            this.m_jb = jb;
            this.m_zj = zj;
        }

        /// <summary>
        /// The pattern is anchored at the start, so only a leading match counts. For example,
        /// "3B12.5" gives S "3", JB "B" and ZJ "12.5". Null, empty or non-matching input returns
        /// null. Whether v is shortened when del is true depends on Text.GetGroups.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static SLJBZJ? Extract(ref string v, bool del = false)
        {
            ushort sl = 0;
            JB jb = 0;
            ZJ zj = (ZJ)0;

            if (string.IsNullOrEmpty(v))
                return null;

            string pattern = @"^(?<S>\d+)(?<JB>[A-Da-d])(?<ZJ>\d+(\.\d+)?)";
            GroupCollection gc = Text.GetGroups(ref v, pattern, del);
            if (gc == null)
                return null;

            // The S group holds only digits, so this throws only on overflow: "70000A1" raises
            // OverflowException because 70000 exceeds 65535.
            sl = Convert.ToUInt16(gc["S"].Value);
            // The matched letters and the decimal text are turned into JB and ZJ through explicit
            // string conversions on those types.
            jb = (JB)gc["JB"].Value;
            zj = (ZJ)gc["ZJ"].Value;
            return new SLJBZJ(sl, jb, zj);
        }
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static implicit operator SLJBZJ(string v)
        {
            // A string that does not match yields the default struct, which is empty, so ToString
            // returns "" for it.
            SLJBZJ? sljbzj = Extract(ref v);
            if (sljbzj == null)
                return new SLJBZJ();
            return sljbzj.Value;
        }

        public int SL
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get { return m_sl; }
            [MethodImpl(MethodImplOptions.NoInlining)]
            set { m_sl = (ushort)value; }
        }

        public JB JB
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get { return m_jb; }
            [MethodImpl(MethodImplOptions.NoInlining)]
            set { m_jb = value; }
        }

        public ZJ ZJ
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get { return m_zj; }
            [MethodImpl(MethodImplOptions.NoInlining)]
            set { m_zj = value; }
        }

        public string RepString
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get
            {
                if (m_sl == 0 || m_zj == 0)
                    return "";
                // This differs from ToString only in using JB's RepString rather than JB's
                // ToString.
                return ((int)m_sl).ToString() + m_jb.RepString + m_zj.ToString();
            }
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public override string ToString()
        {
            if (m_sl == 0 || m_zj == 0)
                return "";
            return ((int)m_sl).ToString() + m_jb.ToString() + m_zj.ToString();
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public static bool operator ==(SLJBZJ j1, SLJBZJ j2)
        {
            // Two values are equal only when all three fields match, and != is its exact negation.
            if (j1.m_jb != j2.m_jb)
                return false;
            if (j1.m_zj != j2.m_zj)
                return false;
            return j1.m_sl == j2.m_sl;
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public static bool operator !=(SLJBZJ j1, SLJBZJ j2)
        {
            if (j1.m_jb != j2.m_jb)
                return true;
            if (j1.m_zj != j2.m_zj)
                return true;
            return j1.m_sl != j2.m_sl;
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public override bool Equals(object obj)
        {
            if (obj is SLJBZJ == false)
                return false;
            SLJBZJ sljbzj = (SLJBZJ)obj;
            return sljbzj == this;
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public override int GetHashCode()
        {
            return base.GetHashCode();
        }

        public bool IsEmpty
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get
            {
                if (m_sl == 0)
                    return true;
                return m_zj == 0;
            }
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public void Write(object f)
        {
            // The fields are written in the order count, JB, ZJ, and Read must consume them in
            // that same order. Both calls are resolved at run time by member name on f.
            NewLateBinding.LateCall(f, null, "WriteInt16", new object[] { m_sl }, null, null, null, true);
            m_jb.Write(f);
            m_zj.Write(f);
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public static SLJBZJ Read(object f)
        {
            ushort sl = Conversions.ToUShort(NewLateBinding.LateGet(f, null, "ReadInt16", null, null, null, null));
            JB jb = JB.Read(f);
            ZJ zj = ZJ.Read(f);
            return new SLJBZJ(sl, jb, zj);
        }

        /// <summary>
        /// The count is not carried into the returned JBZJ2.
        /// </summary>
        public JBZJ2 JBZJ2
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get { return new JBZJ2(JB, ZJ); }
        }
    }
}
