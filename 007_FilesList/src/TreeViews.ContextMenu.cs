/*
 * Handles mouse clicks on tree nodes. A click on a node whose Tag matches one looked-up string
 * opens that node's table if it differs from the current one, first offering to save the current
 * table. A right click then fills and shows a context menu whose entries depend on the node's
 * depth. A separate handler sets a node's image index by its level.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.Text;
using System.Data;
using DataTables;

namespace FilesList
{
    public partial class TreeViews:TreeView
    {
        #region 树形列表的鼠标事件
        private void BuildNodeContextMenu(object sender, TreeNodeMouseClickEventArgs e)    
        {
            // The screen position is read before any dialog or table load, so the menu later opens
            // where the click happened even if the mouse has moved since.
            int x = MousePosition.X;
            int y = MousePosition.Y;
            SetSelectedNode(this, e.Node);
            bool isTable = object.Equals(e.Node.Tag, AppStrings.StringLookup.GetString(644));
            if (isTable)
            {
                // CachedText is reset here; after AppendNodeText it holds the path that is
                // compared with Open_path and added to BasePath to open the table.
                CachedText = "";
                AppendNodeText(this, e.Node);
                // The table is reloaded only when the clicked node's path differs from the open
                // one, so clicking the current table again neither prompts nor reloads.
                bool changed = m_setup.Open_path != CachedText;
                if (changed)
                {
                    // The save prompt appears only when saving is enabled and a file built from
                    // the startup path and the current Open_path exists. A Yes answer saves the
                    // grid under the old path before anything is switched.
                    if (TableSetup.bool_save)
                    {
                        bool exists = FileExists(GetStartupPath() + AppStrings.StringLookup.GetString(656) + m_setup.Open_path + AppStrings.StringLookup.GetString(670));
                        if (exists)
                        {
                            DialogResult result = System.Windows.Forms.MessageBox.Show(label_lbmc.Text + AppStrings.StringLookup.GetString(682), AppStrings.StringLookup.GetString(708), MessageBoxButtons.YesNo, MessageBoxIcon.Asterisk);
                            if (result == DialogResult.Yes)
                            {
                                TemplateGrid.SaveTable(TemplateGrid, m_setup.Open_path, "");
                            }
                        }
                    }
                    // Old and new paths are passed together, after the save step, so the save
                    // above still sees the previous Open_path.
                    ApplyPathSelection(m_setup.Open_path, CachedText);
                    // A null result leaves the tree selection changed but skips OpenTable.
                    Table table = (Table)OpenTableView(TemplateGrid, TemplateGrid, BasePath + CachedText);
                    if (table != null)
                    {
                        OpenTable(CachedText, table);
                    }
                }
            }

            // Left clicks stop here. Only right clicks rebuild and show the menu.
            if (e.Button != MouseButtons.Right)
            {
                return;
            }

            // Items are cleared on each right click so entries from an earlier node's level do not
            // pile up.
            contextMenuStrip2.Items.Clear();
            string[] text = null;
            if (e.Node.Level == 0)
            {
                text = new string[10];
                text[0] = AppStrings.StringLookup.GetString(720);
                text[1] = AppStrings.StringLookup.GetString(736);
                text[2] = AppStrings.StringLookup.GetString(748);
                text[3] = AppStrings.StringLookup.GetString(760);
                text[4] = AppStrings.StringLookup.GetString(774);
                text[5] = AppStrings.StringLookup.GetString(782);
                text[6] = AppStrings.StringLookup.GetString(790);
                text[7] = AppStrings.StringLookup.GetString(798);
                text[8] = AppStrings.StringLookup.GetString(808);
                text[9] = AppStrings.StringLookup.GetString(826);
            }
            else if (e.Node.Level == 1)
            {
                text = new string[7];
                text[0] = AppStrings.StringLookup.GetString(834);
                text[1] = AppStrings.StringLookup.GetString(850);
                text[2] = AppStrings.StringLookup.GetString(862);
                text[3] = AppStrings.StringLookup.GetString(876);
                text[4] = AppStrings.StringLookup.GetString(884);
                text[5] = AppStrings.StringLookup.GetString(892);
                text[6] = AppStrings.StringLookup.GetString(900);
            }
            else if (e.Node.Level == 2)
            {
                text = new string[6];
                text[0] = AppStrings.StringLookup.GetString(910);
                text[1] = AppStrings.StringLookup.GetString(926);
                text[2] = AppStrings.StringLookup.GetString(940);
                text[3] = AppStrings.StringLookup.GetString(948);
                text[4] = AppStrings.StringLookup.GetString(956);
                text[5] = AppStrings.StringLookup.GetString(964);
            }

            string[] items = text;
            for (int i = 0; i < items.Length; i++)
            {
                string obj = items[i];
                // Strings of length 0 or 1 yield no menu item, so a level's array can hold fewer
                // real entries than its size.
                if (obj.Length <= 1)
                {
                    continue;
                }
                ToolStripMenuItem tool = new ToolStripMenuItem();
                // Each entry's text is compared with six looked-up strings, and the first match
                // picks its icon. Entries that match none are added without an image.
                if (obj == AppStrings.StringLookup.GetString(974))
                {
                    tool.Image = Properties.Resources.MenuIcon1;
                }
                else if (obj == AppStrings.StringLookup.GetString(982))
                {
                    tool.Image = Properties.Resources.MenuIcon2;
                }
                else if (obj == AppStrings.StringLookup.GetString(990))
                {
                    tool.Image = Properties.Resources.MenuIcon3;
                }
                else if (obj == AppStrings.StringLookup.GetString(998))
                {
                    tool.Image = Properties.Resources.MenuIcon4;
                }
                else if (obj == AppStrings.StringLookup.GetString(1012))
                {
                    tool.Image = Properties.Resources.MenuIcon5;
                }
                else if (obj == AppStrings.StringLookup.GetString(1024))
                {
                    tool.Image = Properties.Resources.MenuIcon6;
                }
                tool.Text = obj;
                contextMenuStrip2.Items.Add(tool);
            }

            // These are screen coordinates taken from MousePosition at the start of the handler.
            contextMenuStrip2.Show(x, y);
        }
        #endregion

        /// <summary>
        /// Level 0 nodes get image index 0 and level 1 nodes get index 2. Deeper nodes keep their
        /// current image.
        /// </summary>
        private void ToggleNodeExpansion(object sender, TreeViewEventArgs e)
        {
            if (e.Node.Level == 0)
            {
                SetImageIndex(e.Node, 0);
                return;
            }
            if (e.Node.Level == 1)
            {
                SetImageIndex(e.Node, 2);
            }
        }
    }
}
