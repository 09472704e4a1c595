/*
 * Keeps application-wide settings and paths in static fields, and saves part of them to a binary
 * file with EStream and reads it back. XmlSerialize and XmlDeserialize must write and read the
 * same fields in the same order. After loading, the user, gjb, sz and conf paths may be moved from
 * the startup folder to the saved user folder, depending on which subfolders exist there.
 */
using Publics.FW1;
using System;
using System.IO;
using System.Windows.Forms;
using Earth.IO;

namespace Publics
{

     public class EssInfo
    {
        public static string dqxm = "",dqsz="";
        public static float maxTime = 0;
        public static int num = 0;
        public static string sh = "";
        public static string upInfo = "";
        public static string UpVer = "";
        public static string minVer = "";
        public static string dm = "";
        public static string[] sh32;
        public static string requir = "";
        public static string exeVer = "";
        public static string equal = "";
        public static string InForm = "";
        public static string eip = "";
        public static string non="";
        public static float xtxsbl = 1f;
        public static System.Drawing.Imaging.ImageFormat imageFormat = System.Drawing.Imaging.ImageFormat.Png;
        /// <summary>
        /// Any code can read the state, but only SetState can change it.
        /// </summary>
        public static int state { get; private set; }
        public static EJService ser = new EJService();
        public static EHeader header = new EHeader();
        /// <summary>
        /// Each default path is the startup folder plus a suffix from the lookup table;
        /// XmlDeserialize may replace gjbPath, szPath and confPath later.
        /// </summary>
        public static string gjbPath = Application.StartupPath + StringTable.StringLookup.pIFxCpRCA9(23590);
        public static string szPath = Application.StartupPath + StringTable.StringLookup.pIFxCpRCA9(23604);
        public static string confPath = Application.StartupPath + StringTable.StringLookup.pIFxCpRCA9(23616);
        public static bool ZdlEnabled = false;
        public static string userPath = Application.StartupPath;
        public static string dqszPath = Application.StartupPath + StringTable.StringLookup.pIFxCpRCA9(23632);
        public static string open_path = "";
        public static float time = 0;
        public static double update = 0;
        public static double recordDate = 0, testDate = 0;
        public static string Rea="",Ful="",inform="";
        public static int Level = 0, Counter = 0;
        public static double Scale = 0;
        public static void SetState(int i)
        {
            state = i;
        }
        /// <summary>
        /// Writes a leading byte of 1 and then the fields in a fixed order. XmlDeserialize reads
        /// them back in the same order, so a new field must go at the same position in both
        /// methods.
        /// </summary>
        public static void XmlSerialize(string path)
        {
            EStream es = new EStream();
            es.WriteByte(1);
            es.WriteBool(ZdlEnabled);
            es.WriteText2(userPath);
            es.WriteText2(dqszPath);
            es.WriteText2(open_path);
            es.WriteFloat(time);
            es.WriteDouble(update);
            es.WriteDouble(recordDate);
            es.WriteDouble(testDate);
            es.WriteText2(Rea);
            es.WriteText2(Ful);
            es.WriteText2(inform);
            es.WriteInt32(Level);
            es.WriteInt32(Counter);
            es.WriteDouble(Scale);
            es.SaveFile(path);
        }
        public static void XmlDeserialize(string path)
        {
            try
            {
                // If the file is missing, every field keeps its current value and no message is
                // shown.
                if (!File.Exists(path))
                    return;
                EStream es = EStream.OpenFile(path);
                // Reads the leading byte written by XmlSerialize and discards it.
                es.ReadByte();
                ZdlEnabled = es.ReadBool();
                // The value saved from userPath goes into a local variable that hides the static
                // dm field. It becomes userPath only if the checks below pass.
                string dm = es.ReadText2() as string;
                dqszPath = es.ReadText2() as string;
                open_path = es.ReadText2() as string;
                time = es.ReadFloat();
                update = es.ReadDouble();
                recordDate = es.ReadDouble();
                testDate = es.ReadDouble();
                Rea = es.ReadText2() as string;
                Ful = es.ReadText2() as string;
                inform = es.ReadText2() as string;
                Level = es.ReadInt32();
                Counter = es.ReadInt32();
                Scale = es.ReadDouble();
                // If ZdlEnabled is off, the path fields stay as they were, even though the other
                // fields have been loaded.
                if (!ZdlEnabled)
                    return;
                if (!Directory.Exists(dm + StringTable.StringLookup.pIFxCpRCA9(23498)))
                    return;
                userPath = dm;
                // gjbPath always moves along with userPath. szPath moves only if its own subfolder
                // exists.
                gjbPath = userPath + StringTable.StringLookup.pIFxCpRCA9(23512);
                if (Directory.Exists(userPath + StringTable.StringLookup.pIFxCpRCA9(23526)))
                    szPath = userPath + StringTable.StringLookup.pIFxCpRCA9(23538);
                // Returning here leaves confPath at its startup-folder default, while userPath and
                // gjbPath have already moved.
                if (!Directory.Exists(userPath + StringTable.StringLookup.pIFxCpRCA9(23550)))
                    return;
                confPath = userPath + StringTable.StringLookup.pIFxCpRCA9(23566);
            }
            catch (Exception ex)
            {
                // Fields read before the failure keep their new values, and the rest keep their
                // old ones.
                MessageBox.Show(ex.Message, "注册信息存储错误", System.Windows.Forms.MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
            }
        }
    }
}
