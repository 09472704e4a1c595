using System;
using System.Collections;
using System.IO;
using System.Windows.Forms;
using DataTables;

namespace FilesList
{
    public partial class TreeViews : TreeView
    {
        internal static object GetName(object info) => ((FileSystemInfo)info).Name;

        internal static object GetFullName(object info) => ((FileSystemInfo)info).FullName;

        internal static object GetExtension(object path) => Path.GetExtension((string)path);

        internal static object GetSubDirectories(object directory) => ((DirectoryInfo)directory).GetDirectories();

        internal static bool FileExists(object path) => File.Exists((string)path);

        internal static object GetStartupPath() => Application.StartupPath;

        internal static object ReplaceText(object text, object oldValue, object newValue) => ((string)text).Replace((string)oldValue, (string)newValue);

        /// <summary>
        /// The first index, or -1 when the value is absent.
        /// </summary>
        internal static int IndexOfText(object text, object value) => ((string)text).IndexOf((string)value);

        internal static void SetImageIndex(object node, int index) => ((TreeNode)node).ImageIndex = index;

        internal static void SetSelectedImageIndex(object node, int index) => ((TreeNode)node).SelectedImageIndex = index;

        internal static void SetNodeText(object node, object text) => ((TreeNode)node).Text = (string)text;

        internal static void SetNodeName(object node, object name) => ((TreeNode)node).Name = (string)name;

        internal static void SetToolTipText(object node, object text) => ((TreeNode)node).ToolTipText = (string)text;

        internal static object GetNodeText(object node) => ((TreeNode)node).Text;

        internal static object GetChildNodes(object node) => ((TreeNode)node).Nodes;

        internal static object GetNodes(object treeView) => ((System.Windows.Forms.TreeView)treeView).Nodes;

        internal static int AddNode(object nodes, object node) => ((TreeNodeCollection)nodes).Add((TreeNode)node);

        internal static void SetSelectedNode(object treeView, object node) => ((System.Windows.Forms.TreeView)treeView).SelectedNode = (TreeNode)node;

        /// <summary>
        /// Marks a template file node with the tag that a click tests before it opens the template.
        /// </summary>
        internal static void PrepareFileNode(object node) => ((TreeNode)node).Tag = AppStrings.StringLookup.GetString(644);

        /// <summary>
        /// The template's table, or null when it could not be read.
        /// </summary>
        internal object OpenTableView(object template, object grid, object path) => ((MoBan)template).OpenTable((DataGridView)grid, (string)path);

        /// <summary>
        /// A newly opened table starts a new undo history: the old table's snapshots go, and the
        /// opened table is the first one.
        /// </summary>
        internal static void ResetGridView(object grid) => ((E_dgv)grid).DeleteTemp();

        internal static void UpdateGridView(object grid) => ((E_dgv)grid).SaveTemp();

        /// <summary>
        /// Renames the node's folder, or its template file, to the edited label. An empty label or
        /// one with a character a file name can't hold is refused.
        /// </summary>
        private void OnAfterLabelEdit(object sender, NodeLabelEditEventArgs e)
        {
            if (GetEditLabel(e) == null)
                return;
            TreeNode node = (TreeNode)GetLabelEditNode(e);
            string text = (string)TrimString(GetEditLabel(e));
            if (text == "" || IndexOfAnyChar(text, "\\/:*?\"<>|".ToCharArray()) >= 0)
            {
                SetCancelEdit(e, true);
                ShowMessage("名称不能为空，也不能含有 \\ / : * ? \" < > |");
                return;
            }
            CachedText = "";
            AppendNodeText(this, node);
            string oldPath = CachedText;
            string newPath = oldPath.Substring(0, oldPath.Length - node.Text.Length) + text;
            string extension = (string)GetExtension(node.Name);
            if (DirectoryExists(BasePath + oldPath))
                MoveDirectory(BasePath + oldPath, BasePath + newPath);
            else if (FileExists(BasePath + oldPath + extension))
                MoveFile(BasePath + oldPath + extension, BasePath + newPath + extension);
            // The open template keeps being saved where it now lies.
            if (m_setup.Open_path.StartsWith(oldPath))
                m_setup.Open_path = newPath + m_setup.Open_path.Substring(oldPath.Length);
        }

        /// <summary>
        /// Writes the templates under the selected node, or under every checked top node, one
        /// sheet each, into a workbook in the program folder.
        /// </summary>
        private void ToExcel()
        {
            ItemList = new ArrayList();
            int count = GetGridColumnCount(TemplateGrid);
            string[] tab = new string[count];
            int[] iArr = new int[count];
            for (int i = 0; i < count; i++)
            {
                tab[i] = (string)GetColumnHeaderText(GetGridColumnAt(GetGridColumns(TemplateGrid), i));
                iArr[i] = GetColumnWidth(GetGridColumnAt(GetGridColumns(TemplateGrid), i));
            }
            if (!TableSetup.bool_checked)
                CollectRows(SelectedNode, SelectedNode.Text, tab, iArr);
            else
                foreach (TreeNode n in Nodes)
                    if (n.Checked) CollectRows(n, n.Text, tab, iArr);
            ExportMoBanToExcel(new ExcelHelp(), Application.StartupPath + "\\" + GetCurrentDateTime().ToString("yyyyMMddHHmmss") + ".xls", ItemList);
        }
    }
}
