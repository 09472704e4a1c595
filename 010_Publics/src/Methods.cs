/*
 * Loads an assembly from an embedded resource when constructed, keeps two types from it, and calls
 * their methods through reflection to fetch text, fill EssInfo and run a follow-up action when the
 * service reports code 2. Static helpers check connectivity through wininet and a ping, read the
 * MAC of an IP-enabled adapter via WMI, and fetch an IP and a second value from the URL held in
 * EssInfo.eip. ComputeStatusCode combines these: it builds a key from EssInfo.sh, gathers MAC, IP,
 * address and product version, and passes them to InvokeServiceMethod. getInof sets EssInfo.sh,
 * which ComputeStatusCode needs before it can contact the service.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Management;
using System.Net;
using System.Net.NetworkInformation;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Text;
using System.Windows.Forms;

namespace Publics
{
    public partial class Methods
    {
        /// <summary>
        /// 动态加载DLL
        /// </summary>
        private Type primaryType;

        /// <summary>
        /// Used only by ComputeStatusCode when the service answers 2; a new instance is created for
        /// each call.
        /// </summary>
        private Type secondaryType;

        private List<string> entries;

        /// <summary>
        /// IsConnected uses only the boolean result; the flags written to Description are ignored.
        /// </summary>
        [DllImport("wininet.dll", EntryPoint = "InternetGetConnectedState")]
        private static extern bool InternetGetConnectedState(out int Description, int ReservedValue);

        public Methods()
        {
            primaryType = null;
            secondaryType = null;
            entries = new List<string>();
            // LoadAssembly returns object, so this cast throws if the resource does not produce an
            // Assembly; GetType returns null for a type name it cannot find.
            Assembly assembly = (Assembly)LoadAssembly(GetResourceObject());
            primaryType = assembly.GetType("PrimaryType");
            secondaryType = assembly.GetType("SecondaryType");
            // Runs after both types are resolved and uses the same EssInfo.ser that
            // ComputeStatusCode later passes to the service.
            SetHeaderValue(EssInfo.ser, EssInfo.header);
        }

        /// <summary>
        /// 用于判断是否能连接到互联网
        /// </summary>
        /// <returns></returns>
        public static bool IsConnected()
        {
            bool hasConnect;
            int flags = 0;
            // If wininet reports no connection, the ping is skipped and false is returned at once.
            bool connected = InternetGetConnectedState(out flags, 0);
            if (!connected)
            {
                return connected;
            }
            try
            {
                string serverip = "ping.example";
                Ping pingSender = new Ping();
                PingOptions poptions = new PingOptions();
                poptions.DontFragment = true;
                string data = "";
                byte[] buffer = Encoding.UTF8.GetBytes(data);
                int timeout = 120;
                // Sends an empty payload with DontFragment set and a 120 ms timeout; any exception
                // from here on lands in the catch and yields false.
                PingReply preply = pingSender.Send(serverip, timeout, buffer, poptions);
                string newstring = preply.Address.ToString();
                bool isContainMatch;
                // An address of six characters or fewer counts as a match; longer ones are
                // compared on their first seven characters.
                if (newstring.Length <= 6)
                {
                    isContainMatch = true;
                }
                else
                {
                    isContainMatch = newstring.Substring(0, 7) == "203.0.113.2";
                }
                // The result inverts the match, so a matching reply address means not connected.
                hasConnect = !isContainMatch;
            }
            catch
            {
                hasConnect = false;
            }
            return hasConnect;
        }

        /// <summary>
        /// 获取IP和地址
        /// </summary>
        /// <param name="getip"></param>
        /// <param name="getid"></param>
        public static void GetIPAndAddress(ref string getip, ref string getid)
        {
            // Any network or parsing failure is swallowed, leaving both ref values as the caller
            // passed them.
            try
            {
                string url = EssInfo.eip;
                using (WebClient webClient = new WebClient())
                {
                    webClient.Encoding = Encoding.UTF8;
                    string ipString = webClient.DownloadString(url);
                    // A response of 12 characters or fewer leaves both ref values unchanged.
                    if (ipString.Length <= 12)
                    {
                        return;
                    }
                    string[] results = ipString.Split(new string[] { ",\"ip\":" }, StringSplitOptions.RemoveEmptyEntries);
                    getip = results[0];
                    if (results.Length <= 1)
                    {
                        return;
                    }
                    getid = results[1].Replace("\"", "").Replace("\"", "");
                }
            }
            catch
            {
            }
        }

        /// <summary>
        /// 计算机Mac地址
        /// </summary>
        /// <returns></returns>
        public static string GetMacID()
        {
            string mac = "";
            // Walks every adapter configuration; when several are IP-enabled the last one
            // enumerated wins, and an empty string comes back if none is.
            ManagementObjectSearcher query = new ManagementObjectSearcher("Select * From Win32_NetworkAdapterConfiguration");
            ManagementObjectCollection queryCollection = query.Get();
            ManagementObjectCollection.ManagementObjectEnumerator enumerator = queryCollection.GetEnumerator();
            try
            {
                while (enumerator.MoveNext())
                {
                    ManagementObject mo = (ManagementObject)enumerator.Current;
                    // IPEnabled is compared as text against "True" instead of being read as a
                    // bool.
                    if (bool.TrueString.Equals(mo["IPEnabled"].ToString()))
                    {
                        mac = mo["MacAddress"].ToString();
                    }
                }
            }
            finally
            {
                if (enumerator != null)
                    enumerator.Dispose();
            }
            string strReturn = mac;
            return strReturn;
        }

        /// <summary>
        /// 进行版本的大小简单比较 范例 jianchagengxin("2018.10.25.18.09")
        /// </summary>
        /// <param name="Eversion">已知最新的版本号</param>
        /// <returns>已知版本较新时返回该版本号，否则返回空串</returns>
        public string jianchagengxin(string Eversion)
        {
            string result;
            string xg = "";
            // Each dotted part is left-padded to two digits, then the parts are joined and
            // compared as one integer; current 2018.9.1.18.09 becomes 201809011809 and
            // 2018.10.25.18.09 becomes 201810251809, so the latter is returned.
            string[] newversionarr = Convert.ToString(GetProductVersion()).Split(new char[] { '.' });
            string[] Eversionarr = Eversion.Split(new char[] { '.' });
            // The loop runs over the current version's part count, so Eversion needs at least that
            // many parts, and every part must be numeric for Convert.ToInt64.
            for (int Ecs = 0; Ecs < newversionarr.Length; Ecs++)
            {
                newversionarr[Ecs] = newversionarr[Ecs].PadLeft(2, '0');
                Eversionarr[Ecs] = Eversionarr[Ecs].PadLeft(2, '0');
            }
            bool xg1 = Convert.ToInt64(string.Join("", newversionarr)) < Convert.ToInt64(string.Join("", Eversionarr));
            if (xg1)
            {
                xg = Eversion;
            }
            result = xg;
            return result;
        }

        /// <summary>
        /// 检查并复制更新文件
        /// </summary>
        public void jianchaEjisuan()
        {
            string tempSolutionPath, newsolution, tempBatchPath, copyfile, downloadpath, solutionpath;
            FileInfo sjfile, filecopy;
            bool same;
            // newsolution is a relative path, so it resolves against the working directory, not
            // the startup folder.
            tempSolutionPath = Application.StartupPath + @"\temp\doanirailstrySolution";
            newsolution = @"doanirailstrySolution";
            if (!File.Exists(tempSolutionPath) || !File.Exists(newsolution))
            {
                return;
            }
            sjfile = new FileInfo(tempSolutionPath);
            filecopy = new FileInfo(newsolution);
            // Write times are compared as formatted strings first, so FileCompare reads both files
            // only when those strings differ.
            same = sjfile.LastWriteTime.ToString() == filecopy.LastWriteTime.ToString();
            if (!same)
            {
                try
                {
                    if (!FileCompare(tempSolutionPath, newsolution))
                    {
                        // The batch file is copied only after a changed solution file; an error
                        // here is caught and shown as a message box.
                        File.Copy(tempSolutionPath, newsolution, true);
                        tempBatchPath = Application.StartupPath + @"\temp\talmefen.bat";
                        copyfile = @"talmefen.bat";
                        File.Copy(tempBatchPath, copyfile, true);
                    }
                }
                catch (Exception)
                {
                    MessageBox.Show("程序运行出错", "提示", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                }
            }
            downloadpath = Application.StartupPath + @"\temp\doanirailstrySolution";
            solutionpath = @"doanirailstrySolution";
            if (File.Exists(solutionpath) || !File.Exists(downloadpath))
            {
                return;
            }
            File.Copy(downloadpath, solutionpath, true);
        }

        /// <summary>
        /// 校验使用信息并返回服务的状态码
        /// </summary>
        /// <returns></returns>
        public int ComputeStatusCode()
        {
            int code = 0;
            // The key loops read indices 0 to 15, so a shorter EssInfo.sh returns 0 without
            // contacting the service.
            if (EssInfo.sh.Length <= 15)
            {
                return code;
            }
            try
            {
                string ip = "";
                string address = "";
                // With four or more |-separated parts, the fourth plus the encrypted service time
                // becomes the URL for GetIPAndAddress; otherwise ip and address stay empty.
                if (EssInfo.InForm != "")
                {
                    string[] parts = EssInfo.InForm.Split(new char[] { '|' });
                    if (parts.Length > 3)
                    {
                        DateTime serviceTime = GetServiceTime(EssInfo.ser);
                        EssInfo.eip = parts[3] + "" + Encrypt(serviceTime.ToString(""));
                        GetIPAndAddress(ref ip, ref address);
                    }
                }
                string sh = EssInfo.sh;
                string key = "";
                // Takes characters 8 to 15 and then 0 to 7, appending each character code minus 31
                // as decimal text; 'A' (65) adds "34".
                for (int index = 8; index < 16; index++)
                {
                    key = key + (sh[index] - 31);
                }
                for (int index = 0; index < 8; index++)
                {
                    key = key + (sh[index] - 31);
                }
                // Any exception here or in the reflection call below is swallowed, and the code
                // obtained so far is returned, 0 if this call did not complete.
                code = InvokeServiceMethod(EssInfo.ser, key, GetMacID(), ip, address, GetProductVersion());
                if (code == 2)
                {
                    // Code 2 runs SecondaryMethod on a fresh SecondaryType instance and discards
                    // its return value.
                    secondaryType.GetMethod("SecondaryMethod").Invoke(Activator.CreateInstance(secondaryType), null);
                }
            }
            catch
            {
            }
            return code;
        }

        /// <summary>
        /// 获取exer中语言方法
        /// </summary>
        /// <returns></returns>
        public string getString()
        {
            // Invokes a parameterless method with this literal name on a new PrimaryType instance
            // and casts the result to string.
            return (string)primaryType.GetMethod("广州研正电子科技有限公司服务条款").Invoke(Activator.CreateInstance(primaryType), null);
        }

        /// <summary>
        /// 从dll中读取信息到EssInfo
        /// </summary>
        public void getInof()
        {
            // The result must be a string array of at least two entries: the first goes through
            // TextToInt to InvokeEssCal, the second becomes EssInfo.sh.
            string[] InForm = (string[])primaryType.GetMethod("InForm").Invoke(Activator.CreateInstance(primaryType), null);
            InvokeEssCal(TextToInt(InForm[0]));
            EssInfo.sh = InForm[1];
        }
    }
}
