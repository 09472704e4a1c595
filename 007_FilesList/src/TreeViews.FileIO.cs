/*
 * Turns a folder tree into rows of a DataTable, saves and loads objects as binary files, and
 * spreads a node's check state to its subtree. GetDirs calls itself to walk the folders and writes
 * each folder's name, and the name of each .icp file in it, into columns by depth. The two
 * serialization methods report a failure instead of passing it on. OnNodeSelected uses the
 * IsLoaded flag to mute the check events that SetChildrenChecked raises while it sets each child
 * node.
 */
using System;
using System.IO;
using System.Windows.Forms;
using System.Runtime.Serialization.Formatters.Binary;       //这是二进制序列化和反序列化（必备）
using System.Data;
using DataTables;

namespace FilesList
{
    public partial class TreeViews : TreeView
    {
        /// <summary>
        /// 生成树节点
        /// </summary>
        /// <param name="dt"></param>
        /// <param name="dir_p"></param>
        /// <param name="level"></param>
        /// <remarks>
        /// create the file tree;
        /// </remarks>
        public void GetDirs(ref DataTable dt, DirectoryInfo dir_p, int level)
        {
            // The depth is raised first, so the value passed in is one less than the depth at
            // which dir_p's subfolders are handled. Called with -1, the root's subfolders are
            // handled at level 0, and the recursion into each of them runs at level 1.
            level++;

            // get all sub Directories;
            DirectoryInfo[] dirs = dir_p.GetDirectories();

            // A folder with no subfolders yields one row that names it and its ancestors, one per
            // column, with the folder itself in column level-1. For example, at level 2 a folder B
            // under A gives column 0 = A and column 1 = B. At level 0 the loop never runs and the
            // row stays empty.
            if (dirs.Length == 0)
            {
                // resave the path of the leaf directory
                DataRow dr_p = dt.NewRow();
                DirectoryInfo pDir = dir_p;
                for (int j = 0; j < level; j++)
                {
                    dr_p[level - 1 - j] = pDir.Name;
                    pDir = pDir.Parent;
                }
                dt.Rows.Add(dr_p);
                return;
            }

            // Only levels 0 and 1 add rows here, and only level 0 recurses, so no folder more than
            // two steps below the starting folder is read. dt needs at least three columns for the
            // level 1 rows.
            for (int i = 0; i < dirs.Length; i++)
            {
                if (level == 0)
                {
                    string fName = dirs[i].Name;
                    // get all sub files;
                    FileInfo[] ff = dirs[i].GetFiles("*.icp");
                    // A folder with no .icp files still gets a row holding just its name, so it is
                    // listed anyway.
                    if (ff.Length == 0)
                    {
                        DataRow dr = dt.NewRow();
                        dr[0] = fName;
                        dt.Rows.Add(dr);
                    }
                    else
                    {
                        for (int j = 0; j < ff.Length; j++)
                        {
                            if (ff[j].Name != "iDesignData_VELSAVIO.Z01")
                            {
                                DataRow dr = dt.NewRow();
                                dr[0] = fName;
                                dr[1] = ff[j].Name;
                                dt.Rows.Add(dr);
                            }
                        }
                    }
                    GetDirs(ref dt, dirs[i], level);
                }
                else if (level == 1)
                {
                    string pName = dirs[i].Parent.Name;
                    string fName = dirs[i].Name;
                    // get all sub files;
                    FileInfo[] ff = dirs[i].GetFiles("*.icp");
                    if (ff.Length == 0)
                    {
                        DataRow dr = dt.NewRow();
                        dr[0] = pName;
                        dr[1] = fName;
                        dt.Rows.Add(dr);
                    }
                    else
                    {
                        for (int j = 0; j < ff.Length; j++)
                        {
                            if (ff[j].Name != "iDesignData_VELSAVIO.Z01")
                            {
                                DataRow dr = dt.NewRow();
                                dr[0] = pName;
                                dr[1] = fName;
                                dr[2] = ff[j].Name;
                                dt.Rows.Add(dr);
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// serialize
        /// </summary>
        /// <param name="fileName"></param>
        /// <param name="obj"></param>
        /// <remarks>
        /// serilization method
        /// </remarks>
        public void BinarySerialize(string fileName, object obj)
        {
            FileStream fs = null;
            try
            {
                //创建序列化对象，并与文件流创建联系
                BinaryFormatter bFormat = new BinaryFormatter();        //二进制序列化对象，需声明新的命名空间Syetem.Runtime.Serialization.Formatters.Binary
                // FileMode.Create overwrites any existing file with that name.
                fs = new FileStream(fileName, FileMode.Create);
                //序列化对象，即将对象写入文件流中
                bFormat.Serialize(fs, obj);
            }
            catch (Exception e)
            {
                // The error is only written to the console, so the caller gets no sign that the
                // write failed, and a partly written file can be left behind.
                Console.WriteLine(e.Message);
            }
            finally
            {
                if (fs != null) fs.Close();
            }
        
        }

        /// <summary>
        /// deserialize method
        /// </summary>
        /// <param name="fileName"></param>
        /// <returns></returns>
        /// <remarks>
        /// deserializtion method
        /// </remarks>
        public object BinaryDeserialize(string fileName)
        {
            object obj = null;
            FileStream fs = null;

            try
            {
                //创建反序列化对象，并于文件流建立联系
                BinaryFormatter bFormat = new BinaryFormatter();
                // FileMode.Open throws when the file is missing. That failure, like a bad stream,
                // ends in the message box below and a null result, so callers must check for null.
                fs = new FileStream(fileName, FileMode.Open);
                //反序列化对象，即将文件流反序列化为对象
                obj = bFormat.Deserialize(fs);
            }
            catch (Exception e)
            {
                MessageBox.Show(e.Message, "反序列化 ", MessageBoxButtons.OK, MessageBoxIcon.Information);
            }
            finally
            {
                if (fs != null) fs.Close();
            }
            return obj;
        }
        
        /// <summary>
        /// must be sure check
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void OnNodeSelected(object sender, TreeViewEventArgs e)
        {
            if (IsLoaded)
            {
                //递归的时候停止打勾事件，打钩完成后再触发打勾事件
                IsLoaded = false;
                SetChildrenChecked(e.Node, e.Node.Checked);
                IsLoaded = true;
            }
        }

        /// <summary>
        /// Gives every descendant of node the same check state, depth first.
        /// </summary>
        private void SetChildrenChecked(TreeNode node, bool Checked)
        {
            foreach (TreeNode n in node.Nodes)
            {
                n.Checked = Checked;//触发递归赋值

                if (n.GetNodeCount(false) > 0)//如果当前结点存在子结点
                {
                    //迭代递归
                    SetChildrenChecked(n, Checked);
                }
            }
        }

        private void OnDrawNode(object sender, DrawTreeNodeEventArgs e)
        {
            // The control paints every node in its default way; this handler adds no drawing of
            // its own.
            e.DrawDefault = true;
        }

    }
}
