using System;
using System.Collections.Generic;
using System.Linq;
using Snow;

namespace Earth
{
    public class JoinArray
    {
        /// <summary>
        /// Stays null while empty rather than holding a zero-length array, so every member checks
        /// for null first.
        /// </summary>
        JOIN[] Datas;

        public delegate void EventJoin(JoinArray js);
        public event EventJoin Changed;

        public JoinArray()
        {
            Datas = null;
        }

        public JoinArray(JOIN[] js)
        {
            Datas = js;
        }

        public int Count
        {
            get
            {
                if (Datas == null)
                {
                    return 0;
                }
                return Datas.Length;
            }
        }

        /// <summary>
        /// A negative index counts from the end, so -1 is the last entry and -2 the one before it.
        /// Reading or writing while the list is empty throws.
        /// </summary>
        public JOIN this[int i]
        {
            get
            {
                if (i < 0)
                {
                    i = i + Datas.Length;
                }
                return Datas[i];
            }
            // The new entry is not re-sorted, so assigning a different Position can break the
            // Position order.
            set
            {
                if (i < 0)
                {
                    i = i + Datas.Length;
                }
                Datas[i] = value;
                if (Changed != null)
                {
                    Changed(this);
                }
            }
        }

        public void Add(JOIN j)
        {
            if (Datas == null)
            {
                Datas = new JOIN[1];
            }
            else
            {
                Array.Resize(ref Datas, Datas.Length + 1);
            }
            Datas[Datas.Length - 1] = j;

            // Sorting after each append keeps the entries in Position order for readers and for
            // WriteFiele.
            Sort();

            if (Changed != null)
            {
                Changed(this);
            }
        }

        public void Add(byte type, int len, int pt)
        {
            Add(new JOIN(type, (ushort)len, (uint)pt));
        }

        /// <summary>
        /// Returns a copy, so editing the result leaves this list alone. Returns null rather than
        /// an empty array when there are no entries.
        /// </summary>
        public JOIN[] ToArray()
        {
            if (Datas == null || Datas.Length == 0)
            {
                return null;
            }
            return Datas.ToArray();
        }


        public void Sort()
        {
            if (Count < 2)
            {
                return;
            }
            Array.Sort(Datas, delegate(JOIN a, JOIN b)
            {
                return a.Position.CompareTo(b.Position);
            }); 
        }



        /// <summary>
        /// Writes a UInt16 count and then each entry. An empty or null list writes only a zero
        /// count.
        /// </summary>
        public static void WriteFiele(JoinArray js, SnowFile f)
        {
            if (js == null || js.Count == 0)
            {
                f.WriteUInt16(0);
                return;
            }

            f.WriteUInt16((ushort)js.Count);
            for (int i = 0; i < js.Count; i++)
            {
                js.Datas[i].Write(f);
            }
        }

        /// <summary>
        /// A zero count gives null, not an empty JoinArray. Entries are kept in file order and not
        /// sorted.
        /// </summary>
        public static JoinArray ReadFiele(SnowFile f)
        {
            int count = f.ReadUInt16();
            if (count == 0)
            {
                return null;
            }
            JoinArray j = new JoinArray();
            j.Datas = new JOIN[count];

            for (int i = 0; i < count; i++)
            {
                j.Datas[i] = JOIN.Read(f);
            }

            return j;
        }

        public void Remove(int index)
        {
            if (Datas == null)
            {
                return;
            }
            List<JOIN> l = Datas.ToList();
            l.RemoveAt(index);

            // Removing the last entry resets to null, so Count becomes 0 again.
            Datas = l.Count <= 0 ? null : l.ToArray();

            if (Changed != null)
            {
                Changed(this);
            }
        }
    }
}
