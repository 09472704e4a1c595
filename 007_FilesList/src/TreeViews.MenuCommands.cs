/*
 * Handles the tree's context-menu clicks by matching the clicked item's text against fixed labels
 * and lookup strings, then running one node action: expand, toggle check boxes, open a folder,
 * build a template, add, refresh, populate, delete, save or export. Node actions locate files on
 * disk through shared state. Each caller clears CachedText, calls AppendNodeText with the node,
 * then reads BasePath plus CachedText as that node's path. CopyFolder copies a directory tree
 * recursively and asks before it overwrites an existing file.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using System.IO;
using System.Diagnostics;
using DataTables;
using Microsoft.VisualBasic.FileIO;

namespace FilesList
{
    public partial class TreeViews : TreeView
    {
        /// <summary>
        /// The comparisons run in a fixed order and the first match wins. Any exception thrown by a
        /// handler is shown in a message box instead of leaving the event handler.
        /// </summary>
        private void OnMenuItemClicked(object sender, ToolStripItemClickedEventArgs e)
        {
            try
            {
                // The menu is hidden first, so it is already closed even when the chosen action
                // throws and the catch shows its message box.
                this.contextMenuStrip2.Hide();
                // Only the delete branch assigns table, with the result of OpenTableView.
                Table table = null;
                if (e.ClickedItem.Text == AppStrings.StringLookup.N0PArKYgxN(1278))
                {
                    // With no selected node this throws, and the exception ends up in the catch
                    // below.
                    this.SelectedNode.ExpandAll();
                }
                else
                {
                    if (e.ClickedItem.Text == AppStrings.StringLookup.N0PArKYgxN(1288))
                    {
                        if (this.CheckBoxes)
                        {
                            this.CheckBoxes = false;
                        }
                        else
                        {
                            this.CheckBoxes = true;
                        }
                        // The new check-box state is copied into TableSetup.bool_checked, so code
                        // reading that field sees the same setting as the tree.
                        TableSetup.bool_checked = this.CheckBoxes;
                    }
                    else
                    {
                        if (e.ClickedItem.Text == "打开所在文件夹")
                        {
                            this.OpenNodeFolder(this.SelectedNode);
                        }
                        else
                        {
                            if (e.ClickedItem.Text == "生成图片模板")
                            {
                                this.ToDatatable(0);
                                // The tree is redrawn after ToDatatable(0), so it shows whatever
                                // that call produced.
                                this.RefreshTreeView();
                            }
                            else
                            {
                                // This is a substring test, not an equality test, and the full
                                // item text goes to Adds, so several labels sharing that text all
                                // reach this branch.
                                if (e.ClickedItem.Text.Contains(AppStrings.StringLookup.N0PArKYgxN(1322)))
                                {
                                    this.Adds(this.SelectedNode, e.ClickedItem.Text);
                                }
                                else
                                {
                                    if (e.ClickedItem.Text == AppStrings.StringLookup.N0PArKYgxN(1330))
                                    {
                                        this.RefreshPathState(this.SelectedNode);
                                    }
                                    else
                                    {
                                        // This item only acts once a copy has filled the second
                                        // menu label; otherwise the click falls through to the
                                        // later comparisons.
                                        if (e.ClickedItem.Text == AppStrings.StringLookup.N0PArKYgxN(1338) && this.MenuLabels[1] != "")
                                        {
                                            this.PopulateNode(this.SelectedNode);
                                        }
                                        else
                                        {
                                            if (e.ClickedItem.Text == "删除")
                                            {
                                                this.DeleteNodeFiles(this.SelectedNode);
                                                this.CachedText = "";
                                                // After the deletion, the path is rebuilt from the
                                                // node that is selected at that point.
                                                this.AppendNodeText(this, this.SelectedNode);
                                                // If a table file with the lookup suffix exists at
                                                // that path, it is loaded into TemplateGrid.
                                                // Otherwise the label is reset and the grid is
                                                // emptied.
                                                if (File.Exists(this.BasePath + this.CachedText + AppStrings.StringLookup.N0PArKYgxN(1354)))
                                                {
                                                    table = (Table)this.OpenTableView(this.TemplateGrid, this.TemplateGrid, this.BasePath + this.CachedText);
                                                    if (table != null)
                                                    {
                                                        this.OpenTable(this.CachedText, table);
                                                    }
                                                    // Open_path stores the path relative to BasePath,
                                                    // without the suffix.
                                                    this.m_setup.Open_path = this.CachedText;
                                                }
                                                else
                                                {
                                                    this.label_lbmc.Text = AppStrings.StringLookup.N0PArKYgxN(1366);
                                                    this.TemplateGrid.Rows.Clear();
                                                }
                                            }
                                            else
                                            {
                                                if (e.ClickedItem.Text == AppStrings.StringLookup.N0PArKYgxN(1380))
                                                {
                                                    this.SaveTreeData();
                                                }
                                                else
                                                {
                                                    if (e.ClickedItem.Text == "转换为Excel")
                                                    {
                                                        this.ToExcel();
                                                    }
                                                }
                                            }
                                        }
                                    }
                                }
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                // ex.ToString() includes the exception type and stack trace, not only the message.
                MessageBox.Show(ex.ToString(), "异常捕获", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
            }
        }
        /// <summary>
        /// Nodes whose Name contains the lookup marker are replaced by their parent before the path
        /// is built, so the folder that holds them is opened. When there is no node, or the built
        /// directory does not exist, BasePath is opened instead.
        /// </summary>
        private void OpenNodeFolder(TreeNode n)
        {
            string path = "";
            if (n != null)
            {
                if (n.Name.Contains(AppStrings.StringLookup.N0PArKYgxN(1442)))
                {
                    n = n.Parent;
                }
                this.CachedText = "";
                this.AppendNodeText(this, n);
                path = this.BasePath + this.CachedText;
            }
            if (path != "" && Directory.Exists(path))
            {
                Process.Start(path);
            }
            else
            {
                // For example, a null node leaves path as "", so BasePath is passed to
                // Process.Start.
                Process.Start(this.BasePath);
            }
        }
        private void DeleteNodeFiles(TreeNode n)
        {
            // The prompt text uses SelectedNode.Text. Cancel returns before anything on disk or in
            // the tree changes.
            DialogResult v = MessageBox.Show(AppStrings.StringLookup.N0PArKYgxN(1454) + this.SelectedNode.Text + AppStrings.StringLookup.N0PArKYgxN(1470), "提示", MessageBoxButtons.OKCancel, MessageBoxIcon.Asterisk);
            if (v != DialogResult.OK)
            {
                return;
            }
            this.CachedText = "";
            this.AppendNodeText(this, n);
            // Nodes whose Name contains the marker are deleted as one file at the node path plus a
            // suffix. Any other node removes its whole directory. Both calls send the items to the
            // Recycle Bin and show only error dialogs.
            if (this.SelectedNode.Name.Contains(AppStrings.StringLookup.N0PArKYgxN(1514)))
            {
                FileSystem.DeleteFile(this.BasePath + this.CachedText + AppStrings.StringLookup.N0PArKYgxN(1526), UIOption.OnlyErrorDialogs, RecycleOption.SendToRecycleBin);
            }
            else
            {
                FileSystem.DeleteDirectory(this.BasePath + this.CachedText, UIOption.OnlyErrorDialogs, RecycleOption.SendToRecycleBin);
            }
            // The node is removed only after the delete call returns. If that call throws, the
            // node stays in the tree.
            n.Remove();
        }
        /// <summary>
        /// Returns true only when every entry at this level has been processed without an
        /// exception. An exception shows a message box and returns false. Each recursive call
        /// reports its own failures the same way.
        /// </summary>
        private bool CopyFolder(string sour_Path = "", string tag_Path = "", string new_name = "")
        {
            bool g_z = false;
            try
            {
                if (Directory.Exists(tag_Path))
                {
                    // new_name is appended with no separator. For example, tag_Path "D:\a\" and
                    // new_name "b" give "D:\a\b", while "D:\a" gives "D:\ab".
                    tag_Path = tag_Path + new_name;
                    Directory.CreateDirectory(Path.GetFullPath(tag_Path));
                }
                else
                {
                    // When the target does not exist yet, it is created exactly as given, and
                    // new_name is not used.
                    Directory.CreateDirectory(Path.GetFullPath(tag_Path));
                }
                // Files and subfolders are copied into tag_Path, which includes new_name when the
                // target folder already existed.
                string[] t_l = Directory.GetFileSystemEntries(sour_Path);
                for (int j = 0; j < t_l.Length; j++)
                {
                    string t_2 = t_l[j];
                    string t_3;
                    if (Directory.Exists(t_2))
                    {
                        // The entry name is the text after the last backslash. For example,
                        // "C:\src\img" gives "img" and the target tag_Path\img. The folder is
                        // created before the recursion, so the inner call sees an existing target
                        // and appends the empty name.
                        t_3 = tag_Path + "\\" + t_2.Substring(t_2.LastIndexOf("\\") + 1);
                        if (!Directory.Exists(t_3))
                        {
                            Directory.CreateDirectory(t_3);
                        }
                        this.CopyFolder(t_2, t_3, "");
                    }
                    else
                    {
                        string t_4 = t_2.Substring(t_2.LastIndexOf("\\") + 1);
                        t_3 = tag_Path + "\\" + t_4;
                        // An existing target file causes one Yes/No prompt for that file. Yes
                        // overwrites it, and No leaves the target untouched and continues with the
                        // next entry.
                        if (!File.Exists(t_3))
                        {
                            File.Copy(t_2, t_3);
                        }
                        else
                        {
                            DialogResult p = MessageBox.Show(AppStrings.StringLookup.N0PArKYgxN(1568), "提示", MessageBoxButtons.YesNo, MessageBoxIcon.Question);
                            if (p == DialogResult.Yes)
                            {
                                File.Copy(t_2, t_3, true);
                            }
                        }
                    }
                }
                g_z = true;
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.ToString());
            }
            return g_z;
        }
    }
}
