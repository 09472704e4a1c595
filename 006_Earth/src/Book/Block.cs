/*
 * Holds one bar entry while it is built and turns it into a Hashtable of named fields with
 * GetData. GetData returns null for an entry missing its JBZJ or its SL, or missing both its point
 * list and its BH text. The constructor sets the text fields to empty and creates the
 * MiddleExplain. The AddLength and AddJentou methods create the MiddleExplain again if Points has
 * been set to null, then forward to it.
 */
using System;
using System.Collections;
using System.Runtime.CompilerServices;
using Earth.Steel;

namespace Earth.Book
{
    class Block
    {
        internal string GJM;
        internal string BZ;
        internal string BH;
        internal JBZJ2 JBZJ;
        internal int SL ;
        internal int JSL;
        internal TypePoint SPoint;
        internal TypePoint EPoint;
        internal int Length;
        internal MiddleExplain Points;

        [MethodImpl(MethodImplOptions.NoInlining)]
        internal Hashtable GetData()
        {
            if (isErr()) return null;
            Hashtable n = new Hashtable();
            if (GJM != "")
                n.Add("构件名称", GJM);
            n.Add("级别直径", JBZJ.ToString());
            // The count is SL alone when JSL is zero or less, else "SL/JSL"; for example, 4 and 2
            // give "4/2".
            n.Add("数量", SL + (JSL > 0 ? "/" + JSL : ""));
            if (BZ != "")
                n.Add("备注", BZ);
            // With a BH value the entry is written without SPoint and EPoint.
            if (BH != "")
            {
                n.Add("BH", BH);
                Points.GetData(n);
                return n;
            }
            // SPoint and EPoint are optional and are left out when null.
            if (SPoint != null)
                n.Add("SPoint", SPoint.Data);
            Points.GetData(n);
            if (EPoint != null)
                n.Add("EPoint", EPoint.Data);
            return n;
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        private Boolean isErr()
        {
            // An SL of 0 fails the entry even when everything else is set.
            if (JBZJ.IsEmpty || SL == 0 || (Points == null && BH == ""))
                return true;
            return false;
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        internal void AddLength(LENGTH len)
        {
            if (Points == null) Points = new MiddleExplain();
            Points.AddLength(len);
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        internal void AddLength(Int32 len1, Int32 len2)
        {
            if (Points == null) Points = new MiddleExplain();
            Points.AddLength(new LENGTH(len1, len2));
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        internal void AddJentou(String typ, Int32 len)
        {
            if (Points == null) Points = new MiddleExplain();
            Points.AddJentou(typ, len);
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public Block()
        {
            GJM = "";
            BZ = "";
            BH = "";
            Points = new MiddleExplain();
        }
    }
}
