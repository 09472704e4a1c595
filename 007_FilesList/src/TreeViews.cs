/*
 * A TreeView subclass that lists template folders as nodes and opens the chosen template into a
 * grid. The constructor wires owner drawing, drag and drop, label editing, check and click
 * handlers, and a shared context menu. RefreshTreeView rebuilds the nodes, opens the table at
 * m_setup.Open_path and then selects the matching node. OpenTable records the opened path in
 * m_setup and resets the grid and save state. Because of this, m_setup, TemplateGrid, label_lbmc
 * and save must be assigned before RefreshTreeView is called.
 */
using System;
using System.Collections;
using System.Data;
using System.Drawing;
using System.IO;
using System.Runtime.CompilerServices;
using System.Windows.Forms;
using DataTables;

namespace FilesList
{
    public partial class TreeViews : TreeView
    {
        public MB_Setup m_setup;
        public MoBan TemplateGrid;
        public Label label_lbmc;
        public TextBox textBox_xtcs;
        public ToolStripButton save;
        public ContextMenuStrip contextMenuStrip2;
        private string BasePath;
        private string[] MenuLabels;
        private string FilePath;
        private string CachedText;
        private string CachedLabel;
        private ArrayList ItemList;
        private DataTable NodeTable;
        private float QuantityTotal;
        private float PriceTotal;
        private bool IsLoaded;
        [MethodImpl(MethodImplOptions.NoInlining)]
        public TreeViews()
        {
            // Resources, the context menu, both paths and the initial tree are set up only when
            // flag 12 is set. The appearance settings and handler wiring below run either way.
            if (AppStrings.StringLookup.GetFlag(12))
            {
                InitializeResources();
                contextMenuStrip2 = new ContextMenuStrip();
                // BasePath is later removed from full directory paths to form node keys, so node
                // Names end up relative to it.
                BasePath = Application.StartupPath + AppStrings.StringLookup.GetString(502);
                MenuLabels = new string[] { "", "", "", "" };
                FilePath = Application.StartupPath + AppStrings.StringLookup.GetString(516);
                IsLoaded = true;
                InitializeTreeView(this);
                this.AllowDrop = true;
            }
            this.Anchor = ((AnchorStyles)(((AnchorStyles.Top | AnchorStyles.Bottom)
                        | AnchorStyles.Left)
                        | AnchorStyles.Right));
            // With OwnerDrawAll, every node and its lines are painted by OnDrawNode instead of the
            // default renderer.
            this.DrawMode = TreeViewDrawMode.OwnerDrawAll;
            this.Font = new System.Drawing.Font(AppStrings.StringLookup.GetString(548), 10.5F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(134)));
            this.HideSelection = false;
            this.ItemHeight = 22;
            // Users can rename nodes in place, and the edited text is passed to OnAfterLabelEdit.
            this.LabelEdit = true;

            this.AfterCheck += new TreeViewEventHandler(OnNodeSelected);
            this.AfterCollapse += new TreeViewEventHandler(ToggleNodeExpansion);
            this.DrawNode += new DrawTreeNodeEventHandler(OnDrawNode);
            this.ItemDrag += new ItemDragEventHandler(OnItemDrag);
            this.DragDrop += new DragEventHandler(OnDragDrop);
            this.DragEnter += new DragEventHandler(OnDragEnter);
            this.MouseDown += new MouseEventHandler(HandleNodeRightClick);
            this.NodeMouseClick += new TreeNodeMouseClickEventHandler(BuildNodeContextMenu);
            this.AfterLabelEdit += new NodeLabelEditEventHandler(OnAfterLabelEdit);
            #region
            contextMenuStrip2.ItemClicked += new ToolStripItemClickedEventHandler(OnMenuItemClicked);

            #endregion
        }
        [MethodImpl(MethodImplOptions.NoInlining)]
        public void RefreshTreeView()
        {
            DataTables.Table table1;
            bool table1_1;

            BuildNodes();
            // A null result means no table was opened, so OpenTable is skipped. Selecting the node
            // by path is still attempted.
            table1 = (DataTables.Table)OpenTableView(TemplateGrid, TemplateGrid, BasePath + m_setup.Open_path);
            table1_1 = table1 == null;

            if (!table1_1)
            {
                OpenTable(m_setup.Open_path, table1);
            }
            SelectNodeByPath(m_setup.Open_path);
        }
        [MethodImpl(MethodImplOptions.NoInlining)]
        void BuildNodes()
        {
            DirectoryInfo m_direct;
            TreeNode tmp_rootnode;

            if (!AppStrings.StringLookup.GetFlag(16))
                return;

            // When no file exists at FilePath, the tree is built by scanning the subdirectories of
            // BasePath. Otherwise ToTreeView fills it. Both branches clear the existing nodes
            // first.
            if (!File.Exists(FilePath))
            {
                m_direct = new DirectoryInfo(BasePath);
                Nodes.Clear();
                DirectoryInfo[] dir = m_direct.GetDirectories();

                for (int i = 0; i < dir.Length; i++)
                {
                    tmp_rootnode = new TreeNode();
                    tmp_rootnode.Text = dir[i].Name;
                    // The key is the full path with BasePath removed. For example, if BasePath
                    // were C:\App\T\, the folder C:\App\T\Sales would get Name "Sales". Its
                    // children are then loaded from BasePath plus the displayed name.
                    tmp_rootnode.Name = dir[i].FullName.Replace(BasePath, "");
                    tmp_rootnode.ToolTipText = dir[i].Name;
                    tmp_rootnode.ImageIndex = 0;
                    tmp_rootnode.SelectedImageIndex = 1;
                    Nodes.Add(tmp_rootnode);
                    AddDirectoryNodes(tmp_rootnode, BasePath + tmp_rootnode.Text);
                }
            }
            else
            {
                Nodes.Clear();
                ToTreeView();
            }
        }
        [MethodImpl(MethodImplOptions.NoInlining)]
        void SelectNodeByPath(string xpath)
        {
            string[] str_array;
            string str;
            TreeNode treenodeOpen;
            int i;

            if (AppStrings.StringLookup.GetFlag(20))
                return;

            try
            {
                // The path is made relative and split on backslashes. The first segment is looked
                // up by key among the root nodes, and the string indexer yields null when no key
                // matches.
                xpath = xpath.Replace(BasePath, "");
                str_array = xpath.Split(new Char[] { '\\' });
                str = str_array[0];
                treenodeOpen = Nodes[str];
                if (treenodeOpen == null)
                    return;
                // Each further segment is appended to the accumulated key with a separator and
                // looked up among the current node's children. If neither lookup matches, the walk
                // stays on the current node and continues.
                for (i = 1; i < str_array.Length; i++)
                {
                    str = str + AppStrings.StringLookup.GetString(556) + str_array[i];
                    if (treenodeOpen.Nodes[str] != null)
                    {
                        treenodeOpen = treenodeOpen.Nodes[str];
                    }
                    else if (treenodeOpen.Nodes[str + AppStrings.StringLookup.GetString(562)] != null)
                    {
                        treenodeOpen = treenodeOpen.Nodes[str + AppStrings.StringLookup.GetString(574)];
                    }
                }
                // The deepest node that matched is selected. Any exception, such as a null path,
                // is swallowed and the selection is left unchanged.
                this.SelectedNode = treenodeOpen;
            }
            catch
            {

            }
        }
        [MethodImpl(MethodImplOptions.NoInlining)]
        void OpenTable(string name, DataTables.Table dtht_open_table)
        {
            // The label shows the opened name with one substring replaced by another.
            label_lbmc.Text = name.Replace(AppStrings.StringLookup.GetString(586), AppStrings.StringLookup.GetString(592));
            m_setup.Open_path = name;
            ResetGridView(TemplateGrid);
            UpdateGridView(TemplateGrid);
            // Clearing the save flag and disabling the button marks the freshly opened table as
            // unchanged.
            DataTables.TableSetup.bool_save = false;
            save.Enabled = false;
        }
        [MethodImpl(MethodImplOptions.NoInlining)]
        private void HandleNodeRightClick(object sender, MouseEventArgs e)
        {
            #region
            TreeNode firstNode;
            Point point;
            string[] menu_str;
            string ss;
            ToolStripMenuItem tsmi;

            if (!AppStrings.StringLookup.GetFlag(24))
                return;

            firstNode = new TreeNode();
            point = new Point();
            point.X = e.X;
            point.Y = e.Y;
            // The menu appears only for clicks on empty space, where GetNodeAt returns null.
            // Clicks on a node return here and are handled by BuildNodeContextMenu through
            // NodeMouseClick.
            firstNode = GetNodeAt(point);
            if (firstNode != null)
                return;

            if (e.Button == MouseButtons.Right)
            {
                // The menu is rebuilt on every right-click with four items. Their clicks reach
                // OnMenuItemClicked, which was wired once in the constructor.
                contextMenuStrip2.Items.Clear();
                menu_str = new string[4];
                menu_str[0] = AppStrings.StringLookup.GetString(598);
                menu_str[1] = AppStrings.StringLookup.GetString(614);
                menu_str[2] = AppStrings.StringLookup.GetString(626);
                menu_str[3] = AppStrings.StringLookup.GetString(636);
                foreach (string ss1 in menu_str)
                {
                    ss = ss1;

                    tsmi = new ToolStripMenuItem();
                    tsmi.Text = ss;

                    contextMenuStrip2.Items.Add(tsmi);
                }
                // MousePosition is in screen coordinates, so the menu opens at the cursor.
                contextMenuStrip2.Show(System.Windows.Forms.Control.MousePosition.X, System.Windows.Forms.Control.MousePosition.Y);
            }

            #endregion
        }
    }
}
