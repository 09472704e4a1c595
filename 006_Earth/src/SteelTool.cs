/*
 * Models a bent bar end as a chain of parts, each an angle in degrees plus a LENGTH, and converts
 * it between text, binary and drawn forms. Creator and Dismantling parse text such as 90__75 or a
 * bare number into parts, GetText writes them back joined by '+', ReceiveInput edits one part's
 * length, and Write/Read (also used by Clone) serialize a type byte, a count byte and the parts.
 * GetPoints and DrawText walk the chain from a start point, turning the running direction by each
 * angle and stepping by each part's Min, so every angle is relative to the previous segment. Parts
 * are drawn or serialized only when mDataType is 0, and a null part array stands for an empty hook
 * throughout.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Runtime.CompilerServices;
using Snow;
using Earth;
using Earth.Book;
using Earth.Steel;

namespace Earth
{
    public class SteelHook
    {
        /// <summary>
        /// Kind of content; any value other than 0 makes GetPoints and DrawText do nothing, and
        /// Write then stores no part list.
        /// </summary>
        byte mDataType = 0;
        /// <summary>
        /// Parts in walking order; null means no parts, and RemoveAt sets it back to null instead
        /// of leaving an empty array.
        /// </summary>
        Hpart[] mData = null;

        //access
        public LENGTH Length(int t)
        {
            // A negative index counts from the end, so -1 is the last part; mData must not be null
            // here.
            if (t < 0)
            {
                t = t + mData.Length;
            }
            return mData[t].Length;
        }
        /// <summary>
        /// 获取总长度
        /// </summary>
        /// <returns></returns>
        public int GetLength(int zj)
        {
            if (Count == 0)
            {
                return 0;
            }
            // Sums every part's Min, then subtracts the sum of ZJ.Koujian over the angles times
            // zj, truncated to int; e.g. Mins 100 and 200 with a Koujian sum of 1.5 and zj 20 give
            // 300 - 30 = 270. A negative result is clamped to 0.
            float m = 0;
            int a = 0;
            for (int i = 0; i < Count; i++)
            {
                m += ZJ.Koujian(mData[i].Angle);
                a += mData[i].Min;
            }
            a -= (int)(m * zj);
            if (a >= 0)
            {
                return a;
            }
            return 0;
        }

        /// <summary>
        /// Private, so outside code builds hooks through Creator, Read or the public constructors;
        /// it leaves mData null.
        /// </summary>
        SteelHook()
        {
        }
        public static SteelHook Creator(string txt)
        {
            int err = 0;
            Hpart[] vs = SteelHook.Dismantling(txt, ref err);
            // Error 1 with no parts means the text had a valid angle but a first length under 50,
            // so it is rejected instead of being read as a plain number.
            if (vs == null && err == 1)//不符合文本格式
            {
                return null;
            }
            // Otherwise the whole text is read as one number; e.g. "200" fails the 10 to 170 angle
            // range in Dismantling and becomes one 90-degree part of length 200, while a negative
            // number gives -90 with the sign dropped from the length.
            if (vs == null)
            {
                int v = (int)Text.Val(txt);
                // Magnitudes under 50 give no hook at all.
                if (Math.Abs(v) < 50)
                {
                    return null;
                }
                if (v < 0)
                {
                    vs = new Hpart[] { new Hpart(-90, (ushort)Math.Abs(v)) };
                }
                else
                {
                    vs = new Hpart[] { new Hpart(90, (ushort)v) };
                }
            }
            SteelHook result = new SteelHook();
            result.mData = vs;
            return result;
        }
        public string GetText()
        {
            // An empty hook is written as "0".
            if (mData == null || mData.Length == 0)
            {
                return "0";
            }
            // Each part prints as angle__length (see Hpart.ToString), joined by '+', e.g.
            // "90__75+135__100".
            StringBuilder bd = new StringBuilder();
            for (int i = 0; i < mData.Length; i++)
            {
                bd.Append(mData[i].ToString());
                if (i < mData.Length - 1)
                {
                    bd.Append("+");
                }
            }
            return bd.ToString();
        }

        public SteelHook(IList<Hpart> hs)
        {
            // Copies the list into a new array; an empty list gives an empty array, which Count
            // reports as 0 just like null.
            mData = hs.ToArray();
        }
        public SteelHook(params int[] vs)
        {
            // No values leave mData null.
            if (vs.Length == 0)
            {
                return;
            }
            if (vs.Length == 1)
            {
                // A single value is a length: its sign chooses +90 or -90 and its magnitude the
                // length.
                mData = new Hpart[] { new Hpart((short)(vs[0] >= 0 ? 90 : -90), (ushort)Math.Abs(vs[0]), 0) };
                return;
            }
            List<Hpart> hs = new List<Hpart>();
            // Otherwise values are read as (angle, length) pairs and an odd trailing value is
            // ignored, e.g. (90, 100, 135) keeps only the 90/100 part.
            for (int i = 1; i < vs.Length; i += 2)
            {
                Hpart h = new Hpart((short)vs[i - 1], (ushort)Math.Abs(vs[i]), 0);
                // Parts with Min of 20 or less are dropped; if none remain, mData stays null.
                if (h.Min <= 20)
                {
                    continue;
                }
                hs.Add(h);
            }
            if (hs.Count > 0)
            {
                mData = hs.ToArray();
            }
        }
        public SteelHook(bool isL, Vector2d f, Vector2d wf, double wl)
        {
            // Angle between f and wf in whole degrees, treating f * wf as the cosine and
            // converting radians with 180/pi.
            short v = (short)(Math.Acos(f * wf) * 57.29577951308232);
            // Below 10 degrees, or with a length under 50, the hook stays empty.
            if (v < 10 || wl < 50)
            {
                return;
            }
            short s = 1;
            // The sign of f % wf picks the turn direction, and a left end (isL) mirrors it.
            if (!(f % wf > 0))
            {
                s = -1;
            }
            if (isL)
            {
                s = (short)-s;
            }
            v = (short)(v * s);
            mData = new Hpart[] { new Hpart(v, (ushort)wl) };
        }
        public override bool Equals(object obj)
        {
            // Hooks are equal when type, part count and each part's Angle and Length match in
            // order; two hooks without parts are equal.
            if (!(obj is SteelHook))
            {
                return false;
            }
            SteelHook hook = (SteelHook)obj;
            if (mDataType != hook.mDataType)
            {
                return false;
            }
            if (mData == null && hook.mData == null)
            {
                return true;
            }
            else if (mData == null && hook.mData != null)
            {
                return false;
            }
            else if (mData != null && hook.mData == null)
            {
                return false;
            }
            if (mData.Length != hook.mData.Length)
            {
                return false;
            }
            for (int i = 0; i < mData.Length; i++)
            {
                if (mData[i].Angle != hook.mData[i].Angle)
                {
                    return false;
                }
                if (mData[i].Length != hook.mData[i].Length)
                {
                    return false;
                }
            }
            return true;
        }
        public static bool Equals(SteelHook w1, SteelHook w2)
        {
            // Null-tolerant form: two nulls are equal, and exactly one null is not.
            if (w1 == null && w2 == null)
            {
                return true;
            }
            if (w1 != null && w2 != null)
            {
                return w1.Equals(w2);
            }
            return false;
        }
        public override int GetHashCode()
        {
            return base.GetHashCode();
        }
        public int Count
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get
            {
                // A null array counts as zero parts, so callers can test Count before touching
                // mData.
                if (mData == null)
                {
                    return 0;
                }
                return mData.Length;
            }
        }
        public Hpart this[int i]
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get
            {
                // Negative indices count from the end, as in Length; Add relies on this[-1] to
                // fill the new last slot.
                if (i < 0)
                {
                    i += mData.Length;
                }
                return mData[i];
            }
            [MethodImpl(MethodImplOptions.NoInlining)]
            set
            {
                if (i < 0)
                {
                    i += mData.Length;
                }
                mData[i] = value;
            }
        }

        public void GetPoints(List<Point3d> points, Point3d pt, Vector3d direction, Vector3d plane, bool isL)
        {
            // Points are built in a local list and appended only at the end, so an empty hook or a
            // non-zero type adds nothing.
            List<Point3d> L = new List<Point3d>();
            if (mDataType > 0 || mData == null || mData.Length == 0)
            {
                return;
            }
            Vector3d vt = direction;
            Point3d fp = pt;
            // The direction turns cumulatively: each part rotates the previous segment's direction
            // about plane by its angle, then the point advances by the part's Min. E.g. one part
            // 90/100 gives pt moved 100 along direction turned 90 degrees about plane.
            for (int i = 0; i < mData.Length; i++)
            {
                double rotate = mData[i].HAngle;
                // Right-side hooks turn the opposite way.
                if (!isL)
                {
                    rotate = -rotate;
                }
                Matrax3d m = Matrax3d.CreateRotate(plane, rotate);
                vt = m * vt;
                fp += vt * mData[i].Min;
                L.Add(fp);
            }
            // The start point itself is never added; for left ends the list is reversed so points
            // run from the tip back toward pt.
            if (isL)
            {
                L.Reverse();
            }
            points.AddRange(L);
        }
        public void GetPoints(List<Point2d> points, Point2d pt, Vector2d direction, bool isL)
        {
            List<Point2d> L = new List<Point2d>();
            if (mDataType > 0 || mData == null || mData.Length == 0)
            {
                return;
            }
            Vector2d vt = direction;
            Point2d fp = pt;
            // Unlike the 3D version, the turn sign comes from Geometry.Reading of the start
            // direction, not from isL, which here only reverses the output.
            int r = Geometry.Reading(direction);
            for (int i = 0; i < mData.Length; i++)
            {
                double rotate = mData[i].HAngle;
                if (r != 1)
                {
                    rotate = -rotate;
                }
                vt = vt.Rotate(rotate);
                fp += vt * mData[i].Min;
                L.Add(fp);
            }
            if (isL)
            {
                L.Reverse();
            }
            points.AddRange(L);
        }
        public void DrawText(Geometry g, double txtH, Point2d pt, Vector2d direction, bool isL, double off)
        {
            // Nothing is drawn for empty hooks, non-zero types or text heights under 2.
            if (mDataType > 0 || mData == null || mData.Length == 0 || txtH < 2)
            {
                return;
            }
            char a;
            // The side letter becomes part of each label's tag below.
            if (isL)
            {
                a = 'L';
            }
            else
            {
                a = 'R';
            }
            Vector2d vt = direction;
            Point2d fp = pt;
            int r = Geometry.Reading(direction);
            bool o = false;
            for (int i = 0; i < mData.Length; i++)
            {
                #region b
                double rotate = mData[i].HAngle;
                if (r != 1)
                {
                    rotate = -rotate;
                }
                vt = vt.Rotate(rotate);
                // Label anchor: the segment midpoint, pushed sideways by off to the side given by
                // the segment's Reading sign s.
                Point2d pj = fp + vt * mData[i].Min * 0.5;//start
                int s = Geometry.Reading(vt);
                pj += vt.Rotate90() * off * s;
                
                // The text angle follows the segment direction multiplied by s.
                Vector2d offsig = vt * s;
                double ag = offsig.Angle();
                // off2 spans one text height plus twice the offset across the segment; it moves
                // the anchor across the line or between staggered rows.
                Vector2d off2 = vt.Rotate90() * (txtH + off * 2);
                
                if (s == -1)
                {
                    pj += off2;
                    s = s * -1;
                }

                if (r == 1)
                {
                    pj -= off2;
                    s = s * -1;
                }
                // o is false for even indices and true for odd ones, so every second label gets an
                // extra off2 shift, on the side given by s after the adjustments above.
                if (o)
                {
                    if (s == 1)
                    {
                        pj -= off2;
                    }
                    else
                    {
                        pj += off2;
                    }
                }
                o = !o;
                #endregion
                // Sets the tag for the next string: the side letter followed by a char whose code
                // is the part index.
                g.EditText("" + a + (char)i);
                g.DrawString(mData[i].LenString(), pj.To3d(), txtH, ag, 0.7, 1);
                // The walk point fp advances along the segment itself, independent of the shifted
                // label anchor.
                fp += vt * mData[i].Min;
            }
        }

        public bool ReceiveInput(string txt, int t)
        {
            // Converts the text through LENGTH's explicit cast.
            LENGTH les = (LENGTH)txt;
            // A zero entry on the last part deletes it; on any other part it falls through to the
            // Min check below.
            if (les.isZero && t == Count - 1)
            {
                RemoveAt(-1);
                return true;
            }
            if (les.Min < 30)
            {
                return false;
            }
            // The part is copied, its Length replaced and stored back, keeping its Angle.
            Hpart hp = mData[t];
            hp.Length = les;
            mData[t] = hp;
            return true;
        }

        public void Write(SnowFile f)
        {
            // Layout: type byte, then for type 0 a part-count byte followed by each part's Int16
            // angle and LENGTH; Read must mirror this order.
            f.WriteByte(mDataType);
            if (mDataType == 0x00)
            {
                // A null array is written as count 0.
                int i = mData == null ? 0 : mData.Length;
                f.WriteByte((byte)i);
                for (byte b = 0; b < i; b++)
                {
                    mData[b].Write(f);
                }
            }
            
        }
        public static SteelHook Read(SnowFile f)
        {
            SteelHook result = new SteelHook();
            result.mDataType = (byte)f.ReadByte();
            if (result.mDataType == 0x00)
            {
                int i = f.ReadByte();
                // A count of 0 leaves mData null, matching how Write stores a null array.
                if (i > 0)
                {
                    result.mData = new Hpart[i];
                    for (int j = 0; j < i; j++)
                    {
                        result.mData[j] = Hpart.Read(f);
                    }
                }
            }
            return result;
        }

        public SteelHook Clone()
        {
            // Deep copy by serializing into a SnowFile and reading it back from position 0, so the
            // copy shares no array with this hook.
            SnowFile f = new SnowFile();
            Write(f);
            f.Position = 0;
            SteelHook sh = SteelHook.Read(f);
            f.Close();
            return sh;
        }

        public void Add(Hpart h)
        {
            // Grows the array by one and writes the new part into the last slot.
            if (mData == null)
            {
                mData = new Hpart[1];
            }
            else
            {
                Array.Resize(ref mData, mData.Length + 1);
            }
            this[-1] = h;
        }
        public void RemoveAt(int i)
        {
            if (mData == null || mData.Length == 0)
            {
                return;
            }

            if (i < 0)
            {
                i += mData.Length;
            }
            // Indices still out of range after wrapping are ignored.
            if (i < 0 || i >= mData.Length)
            {
                return;
            }
            
            // Removing the only part resets mData to null, the empty state used elsewhere.
            if (mData.Length == 1)
            {
                mData = null;
                return;
            }
            // Later parts shift down one place before the array shrinks.
            for (int j = i; j < mData.Length - 1; j++)
            {
                mData[j] = mData[j + 1];
            }
            Array.Resize(ref mData, mData.Length - 1);
        }

        /// <summary>
        /// Moves i to the next '+', '-' or digit; returns true when none remains, so true means the
        /// text is used up.
        /// </summary>
        static bool FindStart(string txt, ref int i)
        {
            while (i < txt.Length)
            {
                if (txt[i] == '+' || txt[i] == '-' || char.IsNumber(txt[i]))
                {
                    break;
                }
                i++;
            }
            return i == txt.Length;
        }
        static Hpart[] Dismantling(string txt, ref int err)
        {
            int i = 0;
            if (FindStart(txt, ref i))
            {
                return null;
            }
            List<Hpart> vs = new List<Hpart>();
            // After a part is parsed, the loop's i++ steps over the character where parsing
            // stopped, such as a '+' separator, before FindStart seeks the next number.
            for (; i < txt.Length; i++)
            {
                if (FindStart(txt, ref i))
                {
                    break;
                }
                // Parsing stops at the first part that fails; parts read before it are still
                // returned, even when err was set.
                Hpart? hp = Dismantling(txt, ref i, ref err);
                if (!hp.HasValue)
                {
                    break;
                }
                vs.Add(hp.Value);
            }
            if (vs.Count == 0)
            {
                return null;
            }
            return vs.ToArray();
        }
        static Hpart? Dismantling(string txt, ref int i, ref int err)
        {
            int? angle = Text.ReadInt(txt, ref i);
            
            // Angles must be 10 to 170 degrees in magnitude; otherwise null comes back without
            // err, letting Creator fall back to a plain number.
            if (angle == null || Math.Abs(angle.Value) > 170 || Math.Abs(angle.Value) < 10)
            {
                return null;
            }
            if (FindStart(txt, ref i))
            {
                return null;
            }
            // FindStart has already skipped separators such as the underscores in 90__75.
            int? length1 = Text.ReadInt(txt, ref i);
            // A missing first length, or one under 50, is a format error and sets err.
            if (length1 == null || Math.Abs(length1.Value) < 50)
            {
                err = 1;
                return null;
            }
            int? length2 = null;
            // An optional '~' introduces a second length; a failed read after it ends the part
            // without err.
            if (i < txt.Length && txt[i] == '~')
            {
                i++;
                length2 = Text.ReadInt(txt, ref i);
                if (length2 == null)
                {
                    return null;
                }
            }

            // A second length under 50 is dropped, giving a one-length part; lengths are stored as
            // magnitudes while the angle keeps its sign.
            if (length2 == null|| Math.Abs(length2.Value)<50)
            {
                return new Hpart((short)angle, (ushort)Math.Abs(length1.Value));
            }
            return new Hpart((short)angle, (ushort)Math.Abs(length1.Value), (ushort)Math.Abs(length2.Value));
        }
    }

    //structs
    public struct Hpart
    {
        /// <summary>
        /// In degrees; its sign decides which way the walk turns.
        /// </summary>
        public short Angle;//角度

        public Steel.LENGTH Length;

        /// <summary>
        /// Single-length form: the second LENGTH value is 0.
        /// </summary>
        public Hpart(short a, ushort l)
        {
            Angle = a;
            Length = new LENGTH(l, 0);
        }
        public Hpart(short a, ushort la, ushort lb)
        {
            Angle = a;
            Length = new LENGTH(la, lb);
        }
        public Hpart(short a, LENGTH v)
        {
            Angle = a;
            Length = v;
        }

        /// <summary>
        /// Angle converted from degrees to radians for the rotation calls.
        /// </summary>
        internal double HAngle
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get
            {
                return Angle * 0.017453292519943295;
            }
        }
        public string LenString()
        {
            return Length.ToString();
        }
        public override string ToString()
        {
            return Angle + "__" + LenString();
        }
        /// <summary>
        /// The step length used when walking points and summing GetLength.
        /// </summary>
        public int Min
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get
            {
                return Length.Min;
            }
        }

        /// <summary>
        /// Int16 angle, then the LENGTH's own record; Read reads in the same order.
        /// </summary>
        internal void Write(SnowFile f)
        {
            f.WriteInt16(Angle);
            Length.Write(f);
        }
        internal static Hpart Read(SnowFile f)
        {
            short a = f.ReadInt16();
            Steel.LENGTH h = Steel.LENGTH.Read(f);
            return new Hpart(a, h);
        }
    }
}
