/*
 * Saves a set of layout and print settings (row height, font size, margins, orientation,
 * background colour, column widths) to an XML file and reads them back. Saving hands the whole
 * instance to XmlSerializer, so each public instance field becomes an element named after the
 * field. Loading does not use XmlSerializer: it walks the root's child elements by hand and parses
 * each known name into a fresh instance, whose field defaults cover anything absent. Column widths
 * are stored as a JSON string in Lb_lk_str, and loading decodes that string into the static Lb_lk
 * list, which all instances share.
 */
using System;
using System.Collections.Generic;
using System.Xml.Serialization;
using System.Windows.Forms;

namespace DataTables
{
    [Serializable]
    [XmlRoot("MB_Setup")]
    public class MB_Setup
    {
        /// <summary>
        /// Static, so XmlSerializer skips it; it is never written to or read from the settings
        /// file.
        /// </summary>
        public static float xtxsbl = 1f;//系统缩放比例

        public String Open_path = "";
        public int Lb_hg = 30;//行高
        public String Hsx_tpdq;
        public int Hsx_ztdx = 14;//字体大小
        public String Hsx_wzdq;
        public int Fgkkd = 200;//分割块宽度
        public String Lb_bt;
        public String Lb_yj;
        public Boolean Myybt = true;
        public Boolean Dysj = true;
        public Boolean Hbxtbh = true;

        public int Lb_ymsbj = 10;//页面上边距
        public int Lb_ymxbj = 10;//页面下边距
        public int Lb_ymzbj = 10;//页面左边距
        public int Lb_ymybj = 10;//页面右边距

        public bool Spjz = true;
        public bool Hxdy = true;//横向打印
        public String Lb_bjys = "";//背景颜色
        /// <summary>
        /// Static and not serialized; it stays null until a loaded file contains a Lb_lk_str
        /// element, and each later load that has one replaces it for every instance.
        /// </summary>
        public static List<int> Lb_lk = null;
        /// <summary>
        /// Holds a JSON array, for example "[80,120]", which loads into Lb_lk as {80, 120}.
        /// </summary>
        public String Lb_lk_str = "";//栏宽
        /// <summary>
        /// 使用序列化技术存储为XML文件
        /// </summary>
        /// <param name="path"></param>
        /// <param name="setup"></param>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public void XmlSerialize(String path, MB_Setup setup)
        {
            System.IO.Stream s = null;
            System.Xml.Serialization.XmlSerializer xmlFormat = null;
            try
            {
                // FileMode.Create overwrites an existing file, so a failure partway through the
                // write can leave the old settings truncated.
                s = new System.IO.FileStream(path, System.IO.FileMode.Create);
                xmlFormat = new System.Xml.Serialization.XmlSerializer(typeof(MB_Setup));
                xmlFormat.Serialize(s, setup);
            }
            catch (Exception exp)
            {
                // Errors are only shown to the user and are not rethrown, so the caller cannot
                // tell that the save failed.
                MessageBox.Show(exp.Message);
            }
            finally
            {
                if (s != null)
                {
                    s.Close();
                }
            }
        }

        /// <summary>
        /// 使用反序列化技术从XML文件恢复实例对象
        /// </summary>
        /// <param name="path"></param>
        /// <returns></returns>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public MB_Setup XmlDeserialize(String path)
        {
            MB_Setup setup = null;
            // The length limit is raised to its maximum so that a long column-width string is not
            // rejected.
            System.Web.Script.Serialization.JavaScriptSerializer ser = new System.Web.Script.Serialization.JavaScriptSerializer();
            ser.MaxJsonLength = Int32.MaxValue;
            try
            {
                //判断文件是否存在
                Boolean fn = System.IO.File.Exists(path);
                if (fn)
                {
                    System.Xml.XmlDocument xmldoc = new System.Xml.XmlDocument();
                    // With no resolver, Load does not fetch external resources that the XML refers
                    // to.
                    xmldoc.XmlResolver = null;
                    xmldoc.Load(path);
                    // If the root element is missing, indexing the empty list yields null and the
                    // foreach below throws, which the empty catch absorbs.
                    System.Xml.XmlElement nodes = (System.Xml.XmlElement)xmldoc.SelectNodes("MB_Setup")[0];

                    // The instance is created before any field is parsed, so a parse failure later
                    // still returns this object with the fields read up to that point and defaults
                    // for the rest.
                    setup = new MB_Setup();
                    foreach (System.Xml.XmlNode node in nodes)
                    {
                        // Names that are not listed here, such as those of static members, are
                        // skipped without error.
                        if (node.Name == "Open_path")
                        {
                            setup.Open_path = node.InnerText;
                        }
                        else if (node.Name == "Myybt")
                        {
                            // Boolean.Parse ignores case, so the "true"/"false" text that
                            // XmlSerializer writes parses back correctly.
                            setup.Myybt = Boolean.Parse(node.InnerText.ToString());
                        }
                        else if (node.Name == "Lb_hg")
                        {
                            setup.Lb_hg = Int32.Parse(node.InnerText);
                        }
                        else if (node.Name == "Hsx_tpdq")
                        {
                            setup.Hsx_tpdq = (node.InnerText);
                        }
                        else if (node.Name == "Hsx_ztdx")
                        {
                            setup.Hsx_ztdx = Int32.Parse(node.InnerText);
                        }
                        else if (node.Name == "Hsx_wzdq")
                        {
                            setup.Hsx_wzdq = (node.InnerText);
                        }
                        else if (node.Name == "Fgkkd")
                        {
                            setup.Fgkkd = Int32.Parse(node.InnerText);
                        }
                        else if (node.Name == "Lb_bt")
                        {
                            setup.Lb_bt = (node.InnerText);
                        }
                        else if (node.Name == "Lb_yj")
                        {
                            setup.Lb_yj = (node.InnerText);
                        }
                        else if (node.Name == "Dysj")
                        {
                            setup.Dysj = Boolean.Parse(node.InnerText);
                        }
                        else if (node.Name == "Hxdy")
                        {
                            setup.Hxdy = Boolean.Parse(node.InnerText);
                        }
                        else if (node.Name == "Hbxtbh")
                        {
                            setup.Hbxtbh = Boolean.Parse(node.InnerText);
                        }
                        else if (node.Name == "Lb_ymsbj")
                        {
                            setup.Lb_ymsbj = Int32.Parse(node.InnerText);
                        }
                        else if (node.Name == "Lb_ymxbj")
                        {
                            setup.Lb_ymxbj = Int32.Parse(node.InnerText);
                        }
                        else if (node.Name == "Lb_ymzbj")
                        {
                            setup.Lb_ymzbj = Int32.Parse(node.InnerText);
                        }
                        else if (node.Name == "Lb_ymybj")
                        {
                            setup.Lb_ymybj = Int32.Parse(node.InnerText);
                        }
                        else if (node.Name == "Spjz")
                        {
                            setup.Spjz = Boolean.Parse(node.InnerText);
                        }
                        else if (node.Name == "Lb_lk_str")
                        {
                            setup.Lb_lk_str = (node.InnerText);
                            // This writes the static list as a side effect of loading, not just
                            // the returned instance.
                            MB_Setup.Lb_lk = ser.Deserialize<List<int>>(setup.Lb_lk_str);
                        }
                        else if (node.Name == "Lb_bjys")
                        {
                            setup.Lb_bjys = (node.InnerText);
                        }
                    }
                }
            }
            catch
            {
            }
            // Returns null when the file does not exist; a file that exists always yields an
            // instance, even if it is incomplete.
            return setup;
        }
    }
}
