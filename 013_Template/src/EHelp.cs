/*
 * Sets up the host's menus and start-up bookkeeping, and runs the helper program. AddHelp
 * rearranges the settings and file menus, adds the section and help menus, and updates the EStep
 * counters. The help handlers open a local PDF or web pages, or start the helper. When files
 * reports the install as incomplete, the helper is downloaded and unzipped on the background
 * thread kept in myThread, which Close aborts. WriteDoubleArray and ReadDoubleArray give SnowFile
 * a count-prefixed format for lists of doubles.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Net.NetworkInformation;
using System.Text;
using System.Windows.Forms;
using System.Diagnostics;
using Snow;
using ICSharpCode.SharpZipLib.Zip;
using System.Runtime.InteropServices;
using System.Threading;

namespace Template
{
    public static class EHelp
    {
        /// <summary>
        /// Copies of EStep's Data3 and Data2, set on each AddHelp call.
        /// </summary>
        public static int Data3 = 0;
        public static int Data2 = 0;
        public static void AddHelp(MenuStrip menu)
        {
            if (menu == null) return;
            // Menu items 1 and 0 must be ToolStripMenuItems, item 0 with at least five entries and
            // item 1 with at least one; otherwise the casts or RemoveAt throw. Item 1's first
            // entry is kept and added back after the clear, so it follows the new settings entry.
            ToolStripMenuItem sd = (ToolStripMenuItem)menu.Items[1];
            ToolStripItem item = ((ToolStripMenuItem)sd.DropDownItems[0]);
            item.Text = "鼠标选项";
            sd.DropDownItems.Clear();
            sd.Text = "设置";
            addMenu("模板设置", sd, new EventHandler(Svae_Click));
            sd.DropDownItems.Add(item);

            ToolStripMenuItem s = (ToolStripMenuItem)menu.Items[0];
            s.DropDownItems.RemoveAt(4);

            ToolStripMenuItem about = new ToolStripMenuItem("关于我们");
            addMenu("帮助中心", about, new EventHandler(help_Click));
            addMenu("在线视频", about, new EventHandler(video_Click));
            addMenu("智能小E", about, new EventHandler(xiaoe_Click));
            addMenu("关于Vendorix", about, new EventHandler(about_Click));
            ToolStripMenuItem pro = new ToolStripMenuItem("剖面");
            ProMenu(pro);
            menu.Items.Add(pro);
            menu.Items.Add(about);
            menu.Items.Add(about);
            // Data3 counts one more use when at least a day has passed since Data1, in either
            // direction because of Duration, and Data1 then restarts from now. Data1 is written
            // and parsed with the current culture, and DateTime.Parse throws if the stored text no
            // longer parses.
            EStep step = EStep.GetModel();
            ETemlate.Data6 = step.Data6;
            if (!string.IsNullOrEmpty(step.Data1))
            {
                TimeSpan tnow = new TimeSpan(DateTime.Now.Ticks);
                TimeSpan told = new TimeSpan(DateTime.Parse(step.Data1).Ticks);
                TimeSpan t = tnow.Subtract(told).Duration();
                if (t.Days > 0 || t.Hours > 23)
                {
                    step.Data3 += 1;
                    step.Data4 = "1";
                    step.Data1 = DateTime.Now.ToString();
                }
            }
            else step.Data1 = DateTime.Now.ToString();
            // Data5 always gets the latest start time, and SaveConfig stores every change made
            // here.
            step.Data5 = DateTime.Now.ToString("yyyy/MM/dd HH:mm:ss");
            EHelp.Data3 = step.Data3;
            EHelp.Data2 = step.Data2;
            step.SaveConfig();
        }
        public static void Close()
        {
            if (myThread != null && myThread.IsAlive) myThread.Abort();
        }
        /// <summary>
        /// Ends in a slash because the paths below are built by plain concatenation.
        /// </summary>
        private static string localPath = "c:/xiaoehelp/";
        private static string fileName = "xiaoe.zip";
        private static Thread myThread = null;
        private static void addMenu(string text, ToolStripMenuItem about, EventHandler callback)
        {
            ToolStripItem aboutItem = new ToolStripMenuItem(text);
            aboutItem.Click += new EventHandler(callback.Invoke);
            about.DropDownItems.Add(aboutItem);
        }

        /// <summary>
        /// 剖面菜单: 剖面编辑 opens the section editor; each saved section is placed on the drawing
        /// (MB_BELine2d_Fun) or edited. Saving in the editor builds the list again.
        /// </summary>
        private static void ProMenu(ToolStripMenuItem pro)
        {
            // Cleared first because the editor's save callback calls ProMenu again, and the list
            // would otherwise gain duplicate entries.
            pro.DropDownItems.Clear();
            addMenu("剖面编辑", pro, (s, e) => new Profile(() => ProMenu(pro)).Show());
            // A null result from GetProFiles is treated as an empty list. Each handler captures
            // its own m.
            foreach (ProModel m in Profile.GetProFiles() ?? new List<ProModel>())
            {
                ToolStripMenuItem item = new ToolStripMenuItem(m.FileName, m.Image);
                addMenu("放置", item, (s, e) =>
                {
                    // The command is registered again on each click, so it is bound to this
                    // section. The file is reread from FileUrl when the command runs.
                    SnowDraw.RegisterCommand("MB_BELine2d_Fun", dc => BELine2d.DrawLine(dc, Profile.GetProFile(new FileInfo(m.FileUrl))));
                    ((SnowDraw)SnowAttribute.Command("GetSnowDraw")).Command("MB_BELine2d_Fun");
                });
                addMenu("编辑", item, (s, e) =>
                {
                    Profile p = new Profile();
                    p.ReLoad(Profile.GetProFile(new FileInfo(m.FileUrl)), () => ProMenu(pro));
                    p.Show();
                });
                pro.DropDownItems.Add(item);
            }
        }

        private static void about_Click(object sender, EventArgs e)
        {
            about a = new about();
            a.ShowDialog();
        }

        private static void Svae_Click(object sender, EventArgs e)
        {
            Mb_Step a = new Mb_Step();
            a.ShowDialog();
        }

        private static void video_Click(object sender, EventArgs e)
        {
            openUrl("http://video.vendorix.example/mb/");
        }
        private static void xiaoe_Click(object sender, EventArgs e)
        {
            Open();
        }

        private static void Open()
        {
            // If a process with the helper's name is already running, the user is asked first; No
            // cancels.
            if (Process.GetProcessesByName("机器人小E").Length > 0)
            {
                DialogResult r = MessageBox.Show("机器人小E在运行哦！是否再运行一个小E？", "运行提示", MessageBoxButtons.YesNo, MessageBoxIcon.Asterisk);
                if (r == DialogResult.No) return;
            }
            // files returning true means the helper must be downloaded; the download prompt
            // defaults to No.
            if (files())
            {
                if (MessageBox.Show("下载机器人小E吗?", "提示", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) == DialogResult.Yes)
                {
                    if (!IsConnectedInternet())
                    {
                        MessageBox.Show("下载失败!请确保您的电脑有网络!", "失败提示");
                    }
                    else
                        down();
                }
                else return;
            }
            else
            {

                // The Process object is only released here; the started helper keeps running.
                Process pro = Process.Start(localPath + "机器人小E.exe");
                pro.Dispose();
                pro.Close();
            }
        }
        private static void down()
        {
            // Only one download thread runs at a time. As a background thread it does not keep the
            // application alive on exit.
            if (myThread != null && myThread.IsAlive)
            {
                MessageBox.Show("小E正在下载,不要着急!", "下载提示");
            }
            else
            {
                myThread = new Thread(new ThreadStart(ThreadMethod));
                myThread.IsBackground = true;
                myThread.Name = "下载机器人小E";
                myThread.Start();
            }
        }
        private static void ThreadMethod()
        {
            // Fetches the zip library into the start-up folder if absent, then the helper archive.
            // The archive is deleted and the helper started only when unzipping succeeds; an unzip
            // failure shows no message.
            Directory.CreateDirectory(localPath);
            if (!File.Exists(Application.StartupPath + "/ICSharpCode.SharpZipLib.dll"))
                DownLoadFile("https://www.vendorix.example/files/ICSharpCode.SharpZipLib.txt", Application.StartupPath, "/ICSharpCode.SharpZipLib.dll");
            if (DownLoadFile("https://www.vendorix.example/files/%E5%B0%8FE.zip", localPath, fileName))
            {
                if (unZipFile(localPath + fileName, localPath))
                {
                    File.Delete(localPath + fileName);
                    Process pro = Process.Start(localPath + "机器人小E.exe");
                    pro.Dispose();
                    pro.Close();
                }
            }
            else
            {
                MessageBox.Show("下载失败!请联系Vendorix客服!", "失败提示");
            }
        }
        /// <summary>
        /// Returns false only when every listed file exists under localPath, and true when the
        /// folder is missing. When a file is missing, it first deletes each listed file that exists
        /// and the files directly in ConF/dic, so the next download starts from an emptied folder.
        /// </summary>
        private static bool files()
        {
            if (!Directory.Exists(localPath))
                return true;
            var files = new System.Collections.Generic.List<string>() { "Lucene.Net.dll", "PanGu.dll", "PanGu.Lucene.Analyzer.dll", "PosDisplayCtrl.dll", "机器人小E.exe", "机器人小E.exe.config", "ConF/1.js", "ConF/AdminLogin.png", "ConF/echat.data", "ConF/PanGu.xml",
                              "ConF/UserLogin.png", "Dict/ChsDoubleName1.txt",
                 "Dict/ChsDoubleName2.txt", "Dict/ChsSingleName.txt", "Dict/Dict.dct", "Dict/Stopword.txt",
                 "Dict/Synonym.txt", "Dict/Wildcard.txt"
            };
            foreach (var str in files)
            {
                if (!File.Exists(localPath + str))
                {
                    foreach (var str1 in files)
                    {
                        if (File.Exists(localPath + str1)) File.Delete(localPath + str1);
                    }
                    string dicPath = localPath + "ConF/dic";
                    if (Directory.Exists(dicPath))
                    {
                        DirectoryInfo dir = new DirectoryInfo(dicPath);
                        FileInfo[] fileinfo = dir.GetFiles();
                        foreach (FileInfo fi in fileinfo) fi.Delete();
                    }
                    return true;
                }
            }
            return false;
        }
        /// <summary>
        /// The target path joins strLocalDirPath and fileName with no separator, so a caller puts
        /// the slash in one of them. Returns true only when DownloadFile completes; on failure it
        /// shows the message and returns false.
        /// </summary>
        private static bool DownLoadFile(string strUrlFilePath, string strLocalDirPath, string fileName)
        {
            System.Net.WebClient wc = new System.Net.WebClient();
            string strLocalFilePath = strLocalDirPath + fileName;
            System.Net.WebRequest wReq = null;
            try
            {
                wReq = WebRequest.Create(strUrlFilePath);
            }
            catch (Exception ex)
            {
                MessageBox.Show("文件下载失败：" + ex.Message, "系统提示", MessageBoxButtons.OK, MessageBoxIcon.Information);
            }
            try
            {
                wc.DownloadFile(strUrlFilePath, strLocalFilePath);
                wc.Dispose();
                wReq.Abort();
                return true;
            }
            catch (Exception ex)
            {
                MessageBox.Show("文件下载失败：" + ex.Message, "系统提示", MessageBoxButtons.OK, MessageBoxIcon.Information);
                wc.Dispose();
                wReq.Abort();
                return false;
            }
        }
        /// <summary>
        /// Only the boolean result of the wininet call is used; the connection flags are discarded.
        /// </summary>
        private static bool IsConnectedInternet()
        {
            int dwFlag = 0;
            if (InternetGetConnectedState(out dwFlag, 0))
            {
                return true;
            }
            return false;
        }
        [DllImport("wininet")]
        private extern static bool InternetGetConnectedState(out int connectionDescription, int reservedValue);
        /// <summary>
        /// Reads the entries one by one, creates each entry's directory under fileDir and copies
        /// the data in 2048-byte blocks until Read returns 0. Any exception returns false, and
        /// files already written stay on disk.
        /// </summary>
        private static bool unZipFile(string TargetFile, string fileDir)
        {
            string rootFile = " ";
            try
            {
                ZipInputStream zipSteam = new ZipInputStream(File.OpenRead(TargetFile.Trim()));
                ZipEntry zipEntry;
                string rootDir = fileDir;
                string fileRootDir = " ";
                while ((zipEntry = zipSteam.GetNextEntry()) != null)
                {
                    fileRootDir = Path.GetDirectoryName(zipEntry.Name);
                    if (fileRootDir.IndexOf("\\") >= 0)
                    {
                        fileRootDir = fileRootDir.Substring(0, fileRootDir.IndexOf("\\") + 1);
                    }

                    string dir = Path.GetDirectoryName(zipEntry.Name);
                    string fileName = Path.GetFileName(zipEntry.Name);
                    if (dir != " ")
                    {
                        rootDir = fileDir + "\\" + dir;
                        if (!Directory.Exists(rootDir))
                        {
                            Directory.CreateDirectory(rootDir);
                        }
                    }
                    else if (dir == " " && fileName != "")
                    {
                        rootDir = fileDir;
                        rootFile = fileName;
                    }
                    else if (dir != " " && fileName != "")
                    {
                        if (dir.IndexOf("\\") > 0)
                        {
                            rootDir = fileDir + "\\" + dir;
                        }
                    }
                    if (dir == fileRootDir)
                    {
                        rootDir = fileDir + "\\" + fileRootDir;
                    }
                    if (fileName != String.Empty)
                    {
                        FileStream streamWriter = File.Create(rootDir + "\\" + fileName);
                        int size = 2048;
                        byte[] data = new byte[2048];
                        while (true)
                        {
                            size = zipSteam.Read(data, 0, data.Length);
                            if (size > 0)
                            {
                                streamWriter.Write(data, 0, size);
                            }
                            else
                            {
                                break;
                            }
                        }
                        streamWriter.Close();
                    }
                }
                zipSteam.Close();
                return true;
            }
            catch (Exception)
            {
                return false;
            }
        }
        private static void help_Click(object sender, EventArgs e)
        {
            // Opens every PDF in the start-up 备忘记录 folder whose name contains E筋模板手册. The online
            // help page opens only when nothing matched or the folder is missing.
            string st = Application.StartupPath + "\\备忘记录\\";
            bool a = true;
            if (Directory.Exists(st))
            {
                string[] fs = Directory.GetFiles(st);
                foreach (string f in fs)
                {
                    if (f.Contains("E筋模板手册") && f.EndsWith(".pdf"))
                    {
                        Process.Start(f);
                        a = false;
                    }
                }
            }
            if (a)
                openUrl("http://www.vendorix.example/help/mb/");
        }
        public static void openUrl(string url)
        {
            // Only a warning: the URL is still launched without a network.
            if (!NetworkInterface.GetIsNetworkAvailable())
            {
                MessageBox.Show("无网络链接！请链接网络！");
            }
            if (string.IsNullOrEmpty(url)) return;
            using (Process process = new Process())
            {
                // With UseShellExecute the URL opens in the system's default handler, and the
                // using block disposes the Process after the start.
                process.StartInfo.FileName = url;
                process.StartInfo.UseShellExecute = true;
                process.Start();
            }
        }
        /// <summary>
        /// Overwrites a text file under ConF with a fixed relative path to STemplate.dll in the
        /// ANSI code page given by Encoding.Default. It then starts 模板计算.exe from the start-up
        /// folder and exits this application.
        /// </summary>
        public static void WriteUrl()
        {
            string path = System.Windows.Forms.Application.StartupPath + "\\ConF\\Leadway.txt";
            string url = "";
            url = @"...\STemplate.dll";
            FileStream fs = new FileStream(path, FileMode.Create);
            byte[] buffer = Encoding.Default.GetBytes(url);
            fs.Write(buffer, 0, buffer.Length);
            fs.Flush();
            fs.Close();
            Process p = Process.Start(Application.StartupPath + "\\模板计算.exe");
            p.Dispose(); p.Close();
            Application.Exit();
        }

        /// <summary>
        /// Writes an Int32 count and then each value; a null list and an empty list both give a
        /// count of 0.
        /// </summary>
        public static void WriteDoubleArray(this SnowFile file, List<double> data)
        {
            if (data == null || data.Count == 0)
            {
                file.WriteInt32(0);
            }
            else
            {
                file.WriteInt32(data.Count);
                foreach (var d in data)
                {
                    double a = d;
                    file.WriteDouble(a);
                }
            }
        }
        /// <summary>
        /// Reads the layout WriteDoubleArray writes. A count of 0 yields null rather than an empty
        /// list, so an empty list comes back as null. A negative count yields an empty list.
        /// </summary>
        public static List<double> ReadDoubleArray(this SnowFile file)
        {
            List<double> data = new List<double>();
            int count = file.ReadInt32();
            if (count == 0)
                return null;
            while (count > 0)
            {
                data.Add(file.ReadDouble());
                count--;
            }
            return data;
        }
    }
}
