/*
 * Gathers BlockF entries in the order End is called and returns them through ToList, which keeps
 * each non-null result of a block's GetBefore. Start creates the current block, and every setter
 * and Add method writes to it, so each needs a preceding Start. End stores the block without any
 * check. Name sets one name for the whole list rather than per block, and ToList writes that name
 * into the first result when it is a string array.
 */
using System;
using System.Collections.Generic;
using System.Runtime.CompilerServices;
using Earth.Steel;

namespace Earth
{
    public class BookOutputF
    {
        private List<BlockF> Blocks;
        private BlockF TU;
        private string GJM;

        [MethodImpl(MethodImplOptions.NoInlining)]
        public BookOutputF()
        {
            Blocks = new List<BlockF>();
            GJM = "";
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public List<object> ToList()
        {
            List<object> l = new List<object>();
            for (int i = 0; i < Blocks.Count; i++)
            {
                object o = Blocks[i].GetBefore();
                if (o != null) l.Add(o);
            }
            // Only the first result is renamed, and only when it is a string[]; its element 0 is
            // overwritten in place.
            if (l.Count > 0 && l[0] is string[])
            {
                string[] t = (string[])l[0];
                t[0] = GJM;
            }
            return l; 
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public void Start()
        {
            TU = new BlockF();
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public void End()
        {
            if (TU == null) return;
            Blocks.Add(TU);
            TU = null;
        }

        public string Name
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            set { GJM = value; }
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public void SetJBZJ(int jb, float zj)
        {
            // jb and zj are converted to the JB and ZJ enums by cast, and any value is accepted.
            TU.JBZJ = new JBZJ2((JB)jb, (ZJ)zj);
        }

        public JBZJ2 JBZJ
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            set { TU.JBZJ = value; }
        }
        public SLJBZJ SLJBZJ
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            set { TU.JBZJ = value.JBZJ2; TU.SL = value.SL; }
        }
        public int SL
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            set { TU.SL = value; }
        }
        public int JSL
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            set { TU.JSL = value; }
        }
        public string BeiZhu
        {
            // Unlike BookOutput, a later remark replaces the earlier one instead of being
            // appended.
            [MethodImpl(MethodImplOptions.NoInlining)]
            set { TU.BZ = value.Trim(); }
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public void SetLwg(int id, string len)
        {
            // The id is cast to UInt16 before it reaches the block.
            TU.SetLwg((UInt16)id, len);
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public void SetRwg(int id, string len)
        {
            TU.SetRwg((UInt16)id, len);
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public void AddLength(LENGTH len)
        {
            TU.AddLength(len);
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public void AddLength(int len1, int len2)
        {
            TU.AddLength(len1, len2);
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public void AddJentou(string typ, int len = 0)
        {
            // Uses the same letter mapping as BookOutput.AddJentou: a leading T, S or F becomes
            // the character shown.
            if (typ != null && typ.Length > 0)
                if (typ[0] == 'T') typ = Text.Replace(typ, 0, '套');
                else if (typ[0] == 'S') typ = Text.Replace(typ, 0, '丝');
                else if (typ[0] == 'F') typ = Text.Replace(typ, 0, '反');
            TU.AddJentou(typ, len);
        }
    }
}
