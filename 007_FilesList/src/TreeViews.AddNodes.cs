/*
 * Adds numbered folder and file nodes to the tree and creates the matching directories and grid
 * files on disk, keeping the grid's open path in step. FormAdds first moves the selection up or
 * down to the level that suits the item text, creating a root or level-one node if one is missing,
 * and then calls Adds. Adds makes a directory node through CreateChildNode or a new numbered file
 * through HandleOpenPath. Paths are built from BasePath plus CachedText, which AppendNodeText
 * fills from a node and which is cleared before each use.
 */
using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
namespace FilesList
{
    public partial class TreeViews : TreeView
    {
        /// <summary>
        /// Creates the directory before adding the node, so each node's Name holds a real folder
        /// path; icons use level for the normal image and level + 1 for the selected one.
        /// </summary>
        private void CreateChildNode(System.Windows.Forms.TreeNode parentNode, string itemText, string folder, int level)
        {
            // The number is the first unused suffix: if the folder already holds the item text
            // with suffixes 1 and 2 after the separator, the number is 3.
            int number = this.FindLastPosition(folder + AppStrings.StringLookup.N0PArKYgxN(1612) + itemText);
            string fullPath = string.Concat(new object[] { folder, AppStrings.StringLookup.N0PArKYgxN(1618), itemText, number });
            Directory.CreateDirectory(fullPath);
            System.Windows.Forms.TreeNode n0 = new System.Windows.Forms.TreeNode();
            n0.Text = itemText + number;
            n0.Name = fullPath;
            n0.ImageIndex = level;
            n0.SelectedImageIndex = level + 1;
            // Text containing this marker goes at the tree root; other text is added under
            // parentNode.
            if (!itemText.Contains(AppStrings.StringLookup.N0PArKYgxN(1624)))
            {
                parentNode.Nodes.Add(n0);
            }
            else
            {
                this.Nodes.Add(n0);
            }
            // Selecting the new node lets FormAdds read it back as the parent for the next step.
            this.SelectedNode = n0;
        }
        /// <summary>
        /// When edits are pending and the user answers Yes, the grid is saved to the currently
        /// open path before a new numbered file is made; answering No drops those edits, since the
        /// save flag is cleared below either way.
        /// </summary>
        private void HandleOpenPath(System.Windows.Forms.TreeNode n, string itemText)
        {
            if (DataTables.TableSetup.bool_save)
            {
                DialogResult result = MessageBox.Show(label_lbmc.Text + AppStrings.StringLookup.N0PArKYgxN(1636), AppStrings.StringLookup.N0PArKYgxN(1662), MessageBoxButtons.YesNo, MessageBoxIcon.Asterisk);
                if (result == DialogResult.Yes)
                {
                    TemplateGrid.SaveTable(TemplateGrid, m_setup.Open_path, "");
                }
            }
            // A node whose Name equals this value is swapped for its parent, so the file node is
            // attached one level up.
            if (n.Name == AppStrings.StringLookup.N0PArKYgxN(1674))
            {
                n = n.Parent;
            }
            // CachedText was cleared by Adds before this call, so it now holds only this node's
            // path.
            AppendNodeText(this, n);
            int number = this.FindFirstPosition(BasePath + CachedText + AppStrings.StringLookup.N0PArKYgxN(1686));
            string fullPath = string.Concat(new object[] { BasePath, CachedText, AppStrings.StringLookup.N0PArKYgxN(1702), number, AppStrings.StringLookup.N0PArKYgxN(1718) });
            // The grid is emptied so the new numbered file is saved blank; writing it at once also
            // makes the next FindFirstPosition skip this number.
            if (TemplateGrid.RowCount > 1)
            {
                TemplateGrid.Rows.Clear();
            }
            textBox_xtcs.Text = AppStrings.StringLookup.N0PArKYgxN(1730);
            TemplateGrid.SaveTable(TemplateGrid, CachedText + AppStrings.StringLookup.N0PArKYgxN(1736) + number, "");
            TemplateGrid.Refresh();
            DataTables.TableSetup.bool_save = false;
            save.Enabled = false;
            // Later saves go to the new file, since the open path now points at it.
            m_setup.Open_path = CachedText + AppStrings.StringLookup.N0PArKYgxN(1752) + number;
            label_lbmc.Text = m_setup.Open_path.Replace(AppStrings.StringLookup.N0PArKYgxN(1768), AppStrings.StringLookup.N0PArKYgxN(1774));
            System.Windows.Forms.TreeNode n0 = new System.Windows.Forms.TreeNode();
            n0.Text = AppStrings.StringLookup.N0PArKYgxN(1780) + number;
            n0.Name = fullPath;
            // File nodes always use images 6 and 7, whatever their depth.
            n0.ImageIndex = 6;
            n0.SelectedImageIndex = 7;
            n.Nodes.Add(n0);
            this.SelectedNode = n0;
        }
        /// <summary>
        /// Returns the first q from 1 upward for which n followed by q is not an existing
        /// directory; with none present it returns 1.
        /// </summary>
        private int FindLastPosition(string n)
        {
            int q = 0;
            string s;
            do
            {
                q++;
                s = n + q;
            }
            while (Directory.Exists(s));
            return q;
        }
        /// <summary>
        /// Same probe as FindLastPosition, but it tests for files carrying the suffix added below.
        /// </summary>
        private int FindFirstPosition(string n)
        {
            int q = 0;
            string s;
            do
            {
                q++;
                s = n + q + AppStrings.StringLookup.N0PArKYgxN(1794);
            }
            while (File.Exists(s));
            return q;
        }
        public void FormAdds(string itemText)
        {
            if (itemText.Contains(AppStrings.StringLookup.N0PArKYgxN(1806)))
            {
                this.Adds(null, itemText);
                return;
            }
            System.Windows.Forms.TreeNode SelectedNode = this.SelectedNode;
            // With nothing selected, a root node is made first; Adds selects it, so it becomes the
            // parent.
            if (SelectedNode == null)
            {
                this.Adds(null, AppStrings.StringLookup.N0PArKYgxN(1818));
                SelectedNode = this.SelectedNode;
            }
            int l = SelectedNode.Level;
            // For this kind of item, the selection climbs to its level-0 ancestor: three parents
            // from level 3, two from level 2, one from level 1.
            if (itemText.Contains(AppStrings.StringLookup.N0PArKYgxN(1830)))
            {
                if (l == 3)
                {
                    SelectedNode = SelectedNode.Parent.Parent.Parent;
                }
                else if (l == 2)
                {
                    SelectedNode = SelectedNode.Parent.Parent;
                }
                else if (l == 1)
                {
                    SelectedNode = SelectedNode.Parent;
                }
            }
            else
            {
                // A root selection gets a level-one child first, so lower items always have one to
                // hang from.
                if (l == 0)
                {
                    this.Adds(SelectedNode, AppStrings.StringLookup.N0PArKYgxN(1842));
                    SelectedNode = this.SelectedNode;
                    l = SelectedNode.Level;
                }
                // This kind climbs to level 1: two parents from level 3, one from level 2.
                if (itemText.Contains(AppStrings.StringLookup.N0PArKYgxN(1854)))
                {
                    if (l == 3)
                    {
                        SelectedNode = SelectedNode.Parent.Parent;
                    }
                    else if (l == 2)
                    {
                        SelectedNode = SelectedNode.Parent;
                    }
                }
                else if (itemText.Contains(AppStrings.StringLookup.N0PArKYgxN(1866)) && l == 3)
                {
                    SelectedNode = SelectedNode.Parent;
                }
            }
            this.Adds(SelectedNode, itemText);
        }
        /// <summary>
        /// With no selection, or text holding this marker, a directory is made directly under
        /// BasePath with image level 0. Otherwise the text picks a numbered file through
        /// HandleOpenPath or a subfolder with image level 2; any other text does nothing.
        /// </summary>
        public void Adds(System.Windows.Forms.TreeNode SelectedNode, string itemText)
        {
            string str1 = BasePath;
            int l = 0;
            bool nested;
            if (SelectedNode == null)
            {
                nested = false;
            }
            else
            {
                nested = !itemText.Contains(AppStrings.StringLookup.N0PArKYgxN(1880));
            }
            if (!nested)
            {
                this.CreateChildNode(SelectedNode, itemText, str1, l);
                return;
            }
            // AppendNodeText appends to CachedText, so it is reset before the node path is built.
            CachedText = "";
            int Level = SelectedNode.Level;
            if (itemText.Contains(AppStrings.StringLookup.N0PArKYgxN(1892)))
            {
                this.HandleOpenPath(SelectedNode, itemText);
                return;
            }
            if (!itemText.Contains(AppStrings.StringLookup.N0PArKYgxN(1906)))
            {
                return;
            }
            // A level-one selection is replaced by its parent, so the subfolder is created under
            // the root's path.
            if (Level == 1)
            {
                SelectedNode = SelectedNode.Parent;
            }
            AppendNodeText(this, SelectedNode);
            // The folder becomes BasePath plus the node path plus the separator, and
            // CreateChildNode adds the number.
            str1 = str1 + CachedText + AppStrings.StringLookup.N0PArKYgxN(1918);
            l = 2;
            this.CreateChildNode(SelectedNode, itemText, str1, l);
        }
        /// <summary>
        /// Fills MenuLabels with level, full path, node text and a marker when the file exists;
        /// pending edits are saved and the save state cleared.
        /// </summary>
        private void RefreshPathState(System.Windows.Forms.TreeNode n)
        {
            // Reset first because AppendNodeText appends rather than replaces.
            CachedText = "";
            AppendNodeText(this, n);
            MenuLabels[0] = Convert.ToString(n.Level);
            MenuLabels[1] = BasePath + CachedText;
            MenuLabels[2] = n.Text;
            MenuLabels[3] = File.Exists(BasePath + CachedText + AppStrings.StringLookup.N0PArKYgxN(1924)) ? AppStrings.StringLookup.N0PArKYgxN(1936) : "";
            if (!DataTables.TableSetup.bool_save)
            {
                return;
            }
            // Edits go to the previously open path before the state is cleared.
            TemplateGrid.SaveTable(TemplateGrid, m_setup.Open_path, "");
            DataTables.TableSetup.bool_save = false;
            save.Enabled = false;
        }
    }
}
