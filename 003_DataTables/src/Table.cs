/*
 * Holds a few string fields and one integer, saves them to an XML file with XmlSerializer, and
 * reads them back by walking the root element's children by name. The serializer writes each
 * public field as an element named after it, and the loader matches those names. Loading returns a
 * new Table rather than filling the instance it is called on.
 */
using System;
using System.Collections.Generic;
using System.Xml.Serialization;
using System.Xml;
using System.IO;

namespace DataTables
{
    [XmlRoot("Table")]
    [Serializable]
    public class Table
    {
        public string Biao;
        public string Bianhao;
        public string Xiangtong;
        public int Shouhang;
        public string Rq;
        public string BH;
        public string BQH;
        /// <summary>
        /// Every field starts empty, except that Xiangtong has a non-empty default and Shouhang is
        /// zero; XmlSerializer also needs this parameterless constructor.
        /// </summary>
        public Table()
        {
            Biao = "";
            Bianhao = "";
            Xiangtong = "一致";
            Shouhang = 0;
            Rq = "";
            BH = "";
            BQH = "";
        }
        /// <summary>
        /// Writes the table argument, not this instance, and FileMode.Create overwrites any
        /// existing file. It returns true only if serialization completes; on any exception it
        /// shows the message and returns false.
        /// </summary>
        public bool XmlSerializeTable(string path, Table table)
        {
            bool blResult = false;
            try
            {
                using (Stream serializeStream = new FileStream(path, FileMode.Create))
                {
                    XmlSerializer xmlSerializer = new XmlSerializer(typeof(Table));
                    xmlSerializer.Serialize(serializeStream, table);
                    blResult = true;
                }
            }
            catch (Exception ex)
            {
                System.Windows.Forms.MessageBox.Show(ex.Message);
            }
            return blResult;

        }
        /// <summary>
        /// Load and parse errors are not caught here and reach the caller. Missing or empty
        /// elements keep the constructor defaults.
        /// </summary>
        public Table XmlDeserializeTable(string path)
        {
            Table tableResult;
            XmlDocument xmldoc;
            XmlElement xmlelem;
            XmlNodeList xmlnodelist;
            xmldoc = new XmlDocument();
            // A null resolver stops Load from fetching external resources such as DTDs.
            xmldoc.XmlResolver = null;
            Table table = new Table();
            xmldoc.Load(path);
            // If the root element is not named Table, xmlelem ends up null and the next line
            // throws.
            xmlnodelist = xmldoc.SelectNodes("Table");
            xmlelem = (XmlElement)xmlnodelist[0];
            // Children come in document order, so a repeated element overwrites an earlier one.
            System.Collections.IEnumerator ienum = xmlelem.GetEnumerator();
            while (ienum.MoveNext())
            {
                XmlNode xnode = (XmlNode)ienum.Current;
                if (xnode.Name == "Biao" && xnode.InnerText != "")
                {
                    table.Biao = xnode.InnerText;
                }
                if (xnode.Name == "Bianhao" && xnode.InnerText != "")
                {
                    table.Bianhao = xnode.InnerText;
                }
                if (xnode.Name == "Xiangtong" && xnode.InnerText != "")
                {
                    table.Xiangtong = xnode.InnerText;
                }
                if (xnode.Name == "Shouhang" && xnode.InnerText != "")
                {
                    // Int32.Parse turns "12" into 12 but throws FormatException on text like
                    // "12a".
                    table.Shouhang = Int32.Parse(xnode.InnerText);
                }

                if (xnode.Name == "Rq")
                {
                    if (xnode.InnerText == "")
                    {
                        continue;
                    }
                    else
                    {
                        table.Rq = xnode.InnerText;
                    }
                }

                // Unlike the fields above, BH and BQH also accept empty text, so an empty BH
                // element sets BH to "".
                if (xnode.Name == "BH")
                {
                    table.BH = xnode.InnerText;
                }
                if (xnode.Name == "BQH")
                {
                    table.BQH = xnode.InnerText;

                }
            }
            tableResult = table;
            return tableResult;


        }
    }
}
