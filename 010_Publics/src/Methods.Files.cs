/*
 * Copies directory trees, compares two files byte by byte, opens a folder chosen from a tree node,
 * collects files by name suffix, and loads map layer tables into shared global tables.
 * CopyDirectory and the two file searches recurse into subfolders. CopyDirectory passes its
 * destination path down each call, FindFiles passes its result list down, and FindFile adds to a
 * list held by the class. LoadMapData deserializes a configuration table, then imports rows from
 * layer files listed in a text file into GlobalSetup.jiantu0, using BinaryDeserialize and
 * TextToInt.
 */
using System;
using System.Collections.Generic;
using ICSharpCode.SharpZipLib.Zip;
using System.IO;
using System.Windows.Forms;
using System.Data;
using System.Speech.Synthesis;
using System.Speech.Recognition;


namespace Publics
{
    public partial class Methods
    {
        #region 2016-07-07 拷贝操作
        /// <summary>
        /// Copies every file and subfolder of srcdir into desdir, asking before overwriting a file
        /// of the same name. Returns true only when the walk finishes without an exception; any
        /// exception goes to logerror and false is returned.
        /// </summary>
        public bool CopyDirectory(string srcdir = "", string desdir = "", string Time = "")
        {
            bool copied = false;
            try
            {
                string newfile = "";
                //判断目标文件夹是否存在，存在则按时间标记创建，不存在则创建
                if (Directory.Exists(desdir))
                {
                    // An existing destination is not reused: Time is appended to its name, so
                    // desdir "D:\bak" with Time "0707" becomes "D:\bak0707". Recursive calls pass
                    // an empty Time, so an existing subfolder keeps its name and the files merge
                    // into it.
                    desdir += Time;
                    Console.WriteLine(Directory.CreateDirectory(desdir));
                }
                else
                {
                    Console.WriteLine(Directory.CreateDirectory(desdir));
                }
                //先来取得原始文件下的所有文件目录
                string[] files = Directory.GetFileSystemEntries(srcdir);

                //循环文件目录名称
                foreach (string file in files)
                {
                    string newDir = "";
                    //循环判断取得的目录是否文件还是文件夹，不是文件夹则按文件处理
                    if (!Directory.Exists(file))
                    {
                        //查找最后一个“\”
                        string fileName = file.Substring(file.LastIndexOf(@"\") + 1);
                        //拼接子文件路径
                        newfile = desdir + @"\" + fileName;
                        //判断文件名是否存在，不存在则直接拷贝
                        if (!File.Exists(newfile))
                        {
                            // A name not yet present in the destination is copied without
                            // overwrite.
                            File.Copy(file, newfile);
                        }
                        else
                        {
                            //页面提示是否覆盖文件
                            DialogResult dr = MessageBox.Show("存在相同名称，文件覆盖么？", "操作提示", MessageBoxButtons.YesNo, MessageBoxIcon.Question);
                            // Only Yes overwrites. No keeps the existing file and the loop goes
                            // on. The question is asked once for each clashing file.
                            if (dr == System.Windows.Forms.DialogResult.Yes)
                            {
                                //file为源文件 newfile为要拷贝的新文件名
                                File.Copy(file, newfile, true);
                            }
                        }
                    }
                    //文件夹则递归拷贝
                    else
                    {
                        //取得文件名称
                        string dirName = file.Substring(file.LastIndexOf(@"\") + 1);
                        //把目标文件与文件名合并为目标目录
                        newDir = desdir + @"\" + dirName;
                        // The subfolder is only printed here. The recursive call creates it
                        // through the CreateDirectory in its own else branch.
                        if (!Directory.Exists(newDir))
                        {
                            Console.WriteLine(newDir);
                        }
                        //拷贝文件
                        CopyDirectory(file, newDir, "");
                    }
                }

                // The nested call's result is not checked, so a failure inside a subfolder is
                // logged there while this level can still return true.
                copied = true;
            }
            catch (Exception ex)
            {
                logerror(ex);
            }
            return copied;
        }
        #endregion
        #region 2016-07-07 文件比较

        /// <summary>
        /// Returns true when both files have the same length and the same bytes. Both are opened
        /// with FileMode.Open before the try block, so a missing file throws from here.
        /// </summary>
        public bool FileCompare(string file1, string file2)
        {
            bool bb = true;
            //比较两个文件的大小与内容
            FileStream stream2 = new FileStream(file2, FileMode.Open);
            FileStream stream1 = new FileStream(file1, FileMode.Open);
            try
            {
                // Different lengths settle the result without reading any byte.
                if (stream1.Length == stream2.Length)
                {
                    //逐字节比较内容
                    int b;
                    do
                    {
                        b = stream1.ReadByte();
                        // One byte is read from each stream per pass. Equal lengths mean both
                        // reach -1 on the same pass, which ends the loop with bb still true. Two
                        // empty files give -1 and -1 on the first pass and compare as equal.
                        if (b != stream2.ReadByte())
                        {
                            bb = false;
                            break;
                        }
                    }
                    while (b != -1);
                }
                else
                {
                    bb = false;
                }
                //关闭
                stream1.Close();
                stream2.Close();
            }
            //关闭使用的工具
            finally
            {
                if (stream1 != null) stream1.Dispose();
            }
            return bb;
        }
        #endregion

        #region 打开文件位置
        //当操作为单击tree的操作时触发
        public void OpenFileLocation(TreeNode SelectedNode)
        {
            // Starts from the user folder plus a table string. A null node, or a node at level 0,
            // keeps this base path.
            string SelectNode = EssInfo.userPath + StringTable.StringLookup.pIFxCpRCA9(4788);
            //判断SelectedNode是否为空，不为空则进行操作判断
            if (SelectedNode != null)
            {
                // Level 1 adds the parent node's text between two table strings.
                if (SelectedNode.Level == 1)
                {
                    //获取文件夹对象URL地址
                    SelectNode = SelectNode + StringTable.StringLookup.pIFxCpRCA9(4802) + SelectedNode.Parent.Text + StringTable.StringLookup.pIFxCpRCA9(4808);
                }
                else if (SelectedNode.Level == 2)
                {
                    // Level 2 joins six parts: the base path, "ParentNode" and the grandparent's
                    // text, "BaseNode" and the parent's text, then "opentype" at the end.
                    string[] files = new string[6];
                    files[0] = SelectNode;
                    files[1] = "ParentNode";
                    files[2] = SelectedNode.Parent.Parent.Text;
                    files[3] = "BaseNode";
                    files[4] = SelectedNode.Parent.Text;
                    files[5] = "" + "opentype" + "";
                    SelectNode = string.Concat(files);
                }
            }
            //判断获取的URL地址是否存在，不存在则打开默认位置
            if (!Directory.Exists(SelectNode))
            {
                // Any built path that is not an existing folder falls back to a second path under
                // the user folder.
                SelectNode = EssInfo.userPath + StringTable.StringLookup.pIFxCpRCA9(4832);
            }
            // Process.Start on a folder path opens that folder through the shell.
            System.Diagnostics.Process.Start(SelectNode);
        }
        #endregion
        #region 2016-07-07 查找文件内容匹配文件

        /// <summary> 
        /// 查找指定目录下所有子后缀文件，返回符合条件的文件字符串
        /// </summary> 
        /// <param name="path">目录路径</param> 
        /// <param name="ejb">文件后缀</param>
        /// <returns>所有文件字符串</returns>
        public List<String> FindFile(string path, string ejb)
        {
            //根据地址实例化文件和文件夹
            DirectoryInfo di = new DirectoryInfo(path);
            //获取文件夹下的所有文件及文件夹对象
            FileSystemInfo[] files = di.GetFileSystemInfos();
            //循环文件和文件夹
            foreach (FileSystemInfo file in files)
            {
                //判断文件是否为文件夹，如果是则进行递归
                if (file is DirectoryInfo)
                {
                    //实例化文件夹对象
                    DirectoryInfo zdi = new DirectoryInfo(file.FullName);
                    //获取文件夹下所有文件对象
                    FileInfo[] jjes = zdi.GetFiles();
                    //循环文件
                    foreach (FileInfo file1 in jjes)
                    {
                        //只添加名称包含后缀的文件
                        if (file1.Name.Contains(ejb))
                        {
                            //添加文件
                            entries.Add(file1.FullName);
                        }
                    }
                    //取得文件夹下所有文件夹对象
                    DirectoryInfo[] dires = zdi.GetDirectories();
                    //循环文件夹
                    foreach (DirectoryInfo dir in dires)
                    {
                        //递归下一级文件
                        FindFile(dir.FullName, ejb);
                    }

                }
                else
                {
                    //判断文件名称是否包含后缀，如果是则保存
                    if (file.Name.Contains(ejb))
                    {
                        //添加文件,生成路径
                        entries.Add(file.FullName);
                    }
                }
            }
            // Matching uses Contains, so a suffix of "dat" also matches "data.txt". The list is a
            // member shared by all recursive calls and is not cleared here, so a second call also
            // returns the results of earlier calls.
            return entries;

        }

        /// <summary> 
        /// 得到当前目录及子目录文件 
        /// </summary> 
        /// <param name="path">目录路径</param> 
        /// <param name="ejb">文件后缀，能为null</param> 
        /// <returns>指定后缀名的所有文件</returns> 
        public List<String> FindFiles(string path, string ejb, List<string> Item)
        {
            //实例化文件夹对象
            DirectoryInfo di = new DirectoryInfo(path);
            //实例化文件夹下所有子文件夹集合
            DirectoryInfo[] directoryInfo = di.GetDirectories();
            //循环子文件夹集合
            for (int i = 0; i < directoryInfo.Length; i++)
            {
                //取文件路径字符串
                string path1 = directoryInfo[i].FullName;
                //递归子文件夹
                FindFiles(path1, ejb, Item);
            }
            //获取文件夹下以某后缀的文件
            FileInfo[] dirs = di.GetFiles("*" + ejb);
            //循环文件数组
            for (int i = 0; i < dirs.Length; i++)
            {
                //转换文件路径字符串转换为小写格式
                //判断是否以某字符结尾
                if (dirs[i].Name.ToLower().EndsWith(ejb ?? ""))
                {
                    //添加文件路径字符串
                    Item.Add(dirs[i].FullName);
                }
            }
            //返回文件路径集合
            return Item;
        }
        #endregion
        #region 2016-07-07 加载历程
        /// <summary>
        /// 加载数据
        /// </summary>
        public void LoadMapData()
        {
            //获取图集配置表并生成总表
            DataTable jiantu = (DataTable)BinaryDeserialize(Application.StartupPath + "\\Configure.dat");
            // Clone copies only the columns, so Copy of it yields an empty table with the
            // configuration's schema. The layer rows imported below fill it.
            GlobalSetup.jiantu0 = jiantu.Clone().Copy();
            //判断路径表是否已有索引表格 如果有则读取
            if (File.Exists(EssInfo.szPath + "\\Part.txt"))
            {
                // jiantu1 is only replaced when Part.txt exists. Otherwise it keeps its previous
                // value.
                GlobalSetup.jiantu1 = (DataTable)BinaryDeserialize(EssInfo.szPath + "\\Part.txt");
            }
            // Without Path.txt in the user folder, the method prints a path and stops, leaving
            // jiantu0 with no rows.
            if (!File.Exists(EssInfo.userPath + "\\Path.txt"))
            {
                Console.WriteLine(EssInfo.userPath + "\\xiaotu.png");
                return;
            }

            // Each line of imgList.txt is taken as a full file path.
            string[] strarr = File.ReadAllLines(EssInfo.userPath + "\\imgList.txt");  //读取文件夹获取图层路径
            int k = 0;
            for (; k < strarr.Length; k++)
            {
                string s = strarr[k];
                // Only paths ending in A_A.dat count as layer sequence files.
                if (s.EndsWith("A_A.dat")) //筛选出路径中的序列文件
                {
                    int n = s.LastIndexOf("\\");
                    // Drops the folder part and the last four characters. For "C:\m\95001A_A.dat"
                    // this gives "95001A_A".
                    string filenamed = s.Substring(n + 1, s.Length - n - 5); //获取图层名字
                    int number = TextToInt(filenamed);
                    //只加载编号在90000到99999之间的图层
                    if (number >= 90000 && number < 100000)
                    {
                        DataTable dd = (DataTable)BinaryDeserialize(s); //获取某图层的序列索引表
                        // The layer name is written only into the first row's jiantu column,
                        // before the rows are copied.
                        dd.Rows[0]["jiantu"] = filenamed;
                        // ImportRow adds a copy of each row to jiantu0, so the layer table itself
                        // is left as it was.
                        foreach (DataRow dr in dd.Rows)
                        {
                            //将图层添加到总表中
                            GlobalSetup.jiantu0.ImportRow(dr);
                        }
                    }
                }
            }
        }
        #endregion

    }
}
