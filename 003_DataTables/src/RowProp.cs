/*
 * Holds the display settings for one table row (color code, row height, merge flag, font size and
 * two alignment strings) and converts them to and from a compact EStream encoding. Write_RowProp
 * emits a leading format byte followed by the fields in a fixed order, and both Read_RowProp and
 * the non-XML branch of XmlDeserializeRowProp read them back in that same order. The readers use
 * the format byte to pick between ReadTextJ and ReadText for the text fields.
 * XmlDeserializeRowProp also accepts an XML form and falls back to constructor defaults for
 * anything it cannot read.
 */
using System;
using System.Runtime.CompilerServices;
using System.IO;
using System.Text;
using System.Xml;

using Earth.IO;

namespace DataTables
{
    public class RowProp
    {
        /// <summary>
        /// 色码
        /// </summary>
        public string Color;

        /// <summary>
        /// 行高
        /// </summary>
        public int RowH;

        /// <summary>
        /// 是否合并
        /// </summary>
        public bool Merge;

        /// <summary>
        /// 字体大小
        /// </summary>
        public int FontSize;

        /// <summary>
        /// 图片对齐方式
        /// </summary>
        public string ImageAlign;

        /// <summary>
        /// 字体对齐方式
        /// </summary>
        public string FontAlign;

        /// <summary>
        /// 接口序列化
        /// </summary>
        /// <param name="rowProp">序列化的对象</param>
        /// <param name="xm">输出方式</param>
        /// <returns>返回序列化数据</returns>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static Object Write_RowProp(RowProp rowProp, String xm)
        {
            // A font size outside 8..800 discards the whole object, not just the size: for
            // example, FontSize 6 writes empty color, height 0, no merge, size 14 and both
            // alignments "左".
            if (rowProp.FontSize > 800 || rowProp.FontSize < 8)
            {
                rowProp = new RowProp();
            }

            EStream e = new EStream();
            // Format byte 3 means the text fields use WriteText; readers decode any byte of 2 or
            // less with ReadTextJ instead.
            e.WriteByte(3);
            e.WriteText(rowProp.Color);
            e.WriteInt32(rowProp.RowH);
            e.WriteBool(rowProp.Merge);
            e.WriteInt32(rowProp.FontSize);
            e.WriteText(rowProp.ImageAlign);
            e.WriteText(rowProp.FontAlign);

            // The return type is Object, so callers get a byte array unless xm equals
            // Key.String_82010, in which case they get the string from DataString.
            if (xm != Key.String_82010)
            {
                return e.ToArray();
            }
            return e.DataString();
        }

        /// <summary>
        /// 接口反序列化
        /// </summary>
        /// <param name="by">序列化的字节数据</param>
        /// <returns>返回序列化对象</returns>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static RowProp Read_RowProp(Byte[] by)
        {
            RowProp n = new RowProp();
            EStream e = new EStream(by);
            // The fields must be read in exactly the order Write_RowProp wrote them: color,
            // height, merge, size, image alignment, font alignment.
            Int32 a = e.ReadByte();

            // The format byte decides which text reader applies, and it is checked again for the
            // two alignment strings after the numeric fields.
            if (a <= 2)
            {
                n.Color = e.ReadTextJ();
            }
            else
            {
                n.Color = e.ReadText();
            }
            n.RowH = e.ReadInt32();
            n.Merge = e.ReadBool();
            n.FontSize = e.ReadInt32();
            if (a <= 2)
            {
                n.ImageAlign = e.ReadTextJ();
                n.FontAlign = e.ReadTextJ();
            }
            else
            {
                n.ImageAlign = e.ReadText();
                n.FontAlign = e.ReadText();
            }
            return n;
        }

        /// <summary>
        /// 无参构造函数
        /// </summary>
        public RowProp()
        {
            // These defaults are also what Write_RowProp falls back to for an out-of-range font
            // size and what the deserializer returns for fields it cannot read.
            this.Color = "";
            this.RowH = 0;
            this.Merge = false;
            this.FontSize = 14;
            this.ImageAlign = "左";
            this.FontAlign = "左";
        }

        /// <summary>
        /// 正常接口的反序列化
        /// </summary>
        /// <param name="str">序列化的字符数据</param>
        /// <returns>返回序列化对象</returns>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static RowProp XmlDeserializeRowProp(String str)
        {
            RowProp r = new RowProp();

            // The presence of Key.String_82018 in the input selects XML parsing; any other string
            // is treated as EStream string data.
            if (str.Contains(Key.String_82018))
            {
                System.IO.Stream m = new MemoryStream(Encoding.UTF8.GetBytes(str));
                try
                {
                    XmlDocument doc = new XmlDocument();
                    // With no resolver set, the document loads without fetching any external
                    // resources it references.
                    doc.XmlResolver = null;
                    doc.Load(m);
                    // Only the first node matched by the Key.String_82036 query is used; if
                    // nothing matches, the resulting exception is caught and the defaults remain.
                    XmlElement o = (XmlElement)doc.SelectNodes(Key.String_82036)[0];
                    foreach (XmlAttribute a in o.Attributes)
                    {
                        if (a.Name == Key.String_82054)
                        {
                            // A parse failure here ends the loop through the catch, so fields
                            // already set keep their parsed values and the rest keep their
                            // defaults.
                            r.RowH = int.Parse(o.Attributes[Key.String_82066].Value);
                        }
                        else if (a.Name == Key.String_82078)
                        {
                            r.Merge = bool.Parse(o.Attributes[Key.String_82092].Value);
                        }
                        else if (a.Name == Key.String_82106)
                        {
                            r.FontSize = int.Parse(o.Attributes[Key.String_82126].Value);
                        }
                        else if (a.Name == Key.String_82146)
                        {
                            r.Color = o.Attributes[Key.String_82160].Value;
                        }
                        else if (a.Name == Key.String_82174)
                        {
                            r.ImageAlign = o.Attributes[Key.String_82198].Value;
                        }
                        else if (a.Name == Key.String_82222)
                        {
                            r.FontAlign = o.Attributes[Key.String_82244].Value;
                        }
                    }
                }
                catch
                {
                }
                // The stream is closed after the try block whether or not parsing succeeded.
                m.Close();
            }
            else
            {
                try
                {
                    // This branch mirrors Read_RowProp but starts from string data, so a decoding
                    // error leaves a partly filled object instead of throwing.
                    EStream e = EStream.StringData(str);
                    Int32 v = e.ReadByte();

                    if (v <= 2)
                    {
                        r.Color = e.ReadTextJ();
                    }
                    else
                    {
                        r.Color = e.ReadText();
                    }
                    r.RowH = e.ReadInt32();
                    r.Merge = e.ReadBool();
                    r.FontSize = e.ReadInt32();
                    if (v <= 2)
                    {
                        r.ImageAlign = e.ReadTextJ();
                        r.FontAlign = e.ReadTextJ();
                    }
                    else
                    {
                        r.ImageAlign = e.ReadText();
                        r.FontAlign = e.ReadText();
                    }
                }
                catch
                {
                }
            }
            // The caller always receives an object, which may hold defaults for some or all fields
            // if the input could not be read.
            return r;
        }
    }
}
