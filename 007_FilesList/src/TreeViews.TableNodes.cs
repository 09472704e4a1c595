/*
 * Converts between the tree and a table holding up to three path levels plus an order column.
 * NodeToTable flattens nodes into rows by level. ToTreeView takes the four-column folder table
 * from GetDirsAll and matches each row against a table deserialized from FilePath, writing the
 * saved row's position into column 3. It then sorts the table and passes it to TableToNode, which
 * rebuilds the nodes level by level, keyed by their joined path text.
 */
using System;
using System.Data;
using System.IO;
using System.Windows.Forms;

namespace FilesList
{
    public partial class TreeViews : TreeView
    {
        /// <summary>
        /// Each node adds at most one row, with ancestor texts in the lower columns and its own
        /// text in the column of its level. Level-1 nodes whose image index is neither 4 nor 6, and
        /// nodes past level 2 that have children, add no row but are still descended into.
        /// </summary>
        public void NodeToTable(TreeNodeCollection treeNodes, DataTable dt)
        {
            foreach (TreeNode item in treeNodes)
            {
                DataRow dr1;

                if (item.Level == 0)
                {
                    dr1 = dt.NewRow();
                    dr1[0] = item.Text;
                    dt.Rows.Add(dr1);
                }
                else if (item.Level == 1 && item.ImageIndex == 6)
                {
                    dr1 = dt.NewRow();
                    dr1[0] = item.Parent.Text;
                    dr1[1] = item.Text + AppStrings.StringLookup.N0PArKYgxN(2814);
                    dt.Rows.Add(dr1);
                }
                else if (item.Level == 1 && item.ImageIndex == 4)
                {
                    dr1 = dt.NewRow();
                    dr1[0] = item.Parent.Text;
                    dr1[1] = item.Text ?? "";
                    dt.Rows.Add(dr1);
                }
                else if (item.Level == 2)
                {
                    dr1 = dt.NewRow();
                    dr1[0] = item.Parent.Parent.Text;
                    dr1[1] = item.Parent.Text;
                    dr1[2] = item.Text + AppStrings.StringLookup.N0PArKYgxN(2826);
                    dt.Rows.Add(dr1);
                }
                else if (item.Nodes.Count == 0)
                {
                    dr1 = dt.NewRow();
                    TreeNode tn = item;
                    // Walks from the node up to the root, so a level-3 leaf fills columns 3, 2, 1
                    // and 0 with its own, its parent's, its grandparent's and the root's text.
                    for (int i_Level = item.Level; i_Level >= 0; i_Level--)
                    {
                        dr1[i_Level] = tn.Text;
                        if (i_Level > 0) { tn = tn.Parent; }
                    }
                    dt.Rows.Add(dr1);
                }

                // Recursion depends only on having children, not on whether this node added a row.
                if (item.Nodes.Count > 0)
                {
                    NodeToTable(item.Nodes, dt);
                }
            }
        }

        public void ToTreeView()
        {
            DataTable dt_Dirs = GetDirsAll();
            // With fewer than two folder rows the tree is left as it is.
            if (dt_Dirs.Rows.Count < 2) { return; }

            DataTable dt_Saved = (DataTable)BinaryDeserialize(FilePath);

            // A folder row matches the first saved row whose column-0 text, joined with any
            // non-null column 1 and 2 texts, gives the same key. That saved row's index goes into
            // column 3; folder rows with no match are not written here.
            for (int i = 0; i < dt_Dirs.Rows.Count; i++)
            {
                DataRow dr1 = dt_Dirs.Rows[i];
                string s1 = (string)dr1[0];
                if (!(dr1[1] is DBNull)) { s1 = s1 + AppStrings.StringLookup.N0PArKYgxN(2838) + (string)dr1[1]; }
                if (!(dr1[2] is DBNull)) { s1 = s1 + AppStrings.StringLookup.N0PArKYgxN(2844) + (string)dr1[2]; }

                for (int i2 = 0; i2 < dt_Saved.Rows.Count; i2++)
                {
                    DataRow dr2 = dt_Saved.Rows[i2];
                    string s2 = (string)dr2[0];
                    if (!(dr2[1] is DBNull)) { s2 = s2 + AppStrings.StringLookup.N0PArKYgxN(2850) + (string)dr2[1]; }
                    if (!(dr2[2] is DBNull)) { s2 = s2 + AppStrings.StringLookup.N0PArKYgxN(2856) + (string)dr2[2]; }

                    if (s1 == s2)
                    {
                        dr1[3] = i2;
                        break;
                    }
                }
            }

            dt_Dirs.DefaultView.Sort = AppStrings.StringLookup.N0PArKYgxN(2862);
            // TableToNode reads this sorted copy, not dt_Dirs itself.
            DataTable tab1 = dt_Dirs.DefaultView.ToTable();

            TableToNode(tab1, this.Nodes);
        }

        public void TableToNode(DataTable dt, TreeNodeCollection treeNodes)
        {
            // One pass per level, so every parent node exists before its children are placed. The
            // descent below uses the collection's key indexer, which gives null for an absent key.
            for (int i_Level = 0; i_Level < 3; i_Level++)
            {
                for (int i_1 = 0; i_1 < dt.Rows.Count; i_1++)
                {
                    TreeNodeCollection tnc_1 = treeNodes;
                    DataRow dr_1 = dt.Rows[i_1];

                    if (dr_1[i_Level] is DBNull) { continue; }

                    string s_1 = (string)dr_1[i_Level];
                    string s_Path = (string)dr_1[0];

                    // Example: for row ("A", "B", null) at level 1, tnc_1 becomes the children of
                    // the node keyed "A" and s_Path becomes "A", the separator, then "B". At level
                    // 2 the null column skips the row.
                    for (int i_Path = 1; i_Path <= i_Level; i_Path++)
                    {
                        tnc_1 = tnc_1[s_Path].Nodes;
                        s_Path = s_Path + AppStrings.StringLookup.N0PArKYgxN(2878) + (string)dr_1[i_Path];
                    }

                    // Rows that share ancestors reach the same path; this check keeps one node per
                    // path.
                    if (tnc_1.ContainsKey(s_Path)) { continue; }

                    TreeNode tn = new TreeNode();
                    // A marked text is cut to the first non-empty piece around the marker, and the
                    // node gets image pair 6 and 7 instead of level * 2. At level 1, for example,
                    // that means 6 and 7 rather than 2 and 3.
                    if (s_1.Contains(AppStrings.StringLookup.N0PArKYgxN(2884)))
                    {
                        s_1 = s_1.Split(new string[] { AppStrings.StringLookup.N0PArKYgxN(2896) }, StringSplitOptions.RemoveEmptyEntries)[0];
                        tn.Text = s_1;
                        tn.Name = s_Path;
                        tn.ToolTipText = s_1;
                        tn.Expand();
                        tn.ImageIndex = 6;
                        tn.SelectedImageIndex = 7;
                    }
                    else
                    {
                        tn.Text = s_1;
                        tn.Name = s_Path;
                        tn.ToolTipText = s_1;
                        tn.Expand();
                        tn.ImageIndex = i_Level * 2;
                        tn.SelectedImageIndex = i_Level * 2 + 1;
                    }

                    tnc_1.Add(tn);
                }
            }
        }

        public DataTable GetDirsAll()
        {
            DirectoryInfo j_IOIF = new DirectoryInfo(Application.StartupPath + AppStrings.StringLookup.N0PArKYgxN(2908));
            DataTable dtp = new DataTable();

            // The four columns are read by index 0 to 3 in ToTreeView: three path levels, then the
            // saved position.
            dtp.Columns.Add(AppStrings.StringLookup.N0PArKYgxN(2920), Type.GetType(AppStrings.StringLookup.N0PArKYgxN(2928)));
            dtp.Columns.Add(AppStrings.StringLookup.N0PArKYgxN(2958), Type.GetType(AppStrings.StringLookup.N0PArKYgxN(2966)));
            dtp.Columns.Add(AppStrings.StringLookup.N0PArKYgxN(2996), Type.GetType(AppStrings.StringLookup.N0PArKYgxN(3004)));
            dtp.Columns.Add(AppStrings.StringLookup.N0PArKYgxN(3034), Type.GetType(AppStrings.StringLookup.N0PArKYgxN(3042)));

            GetDirs(ref dtp, j_IOIF, -1);
            return dtp;
        }
    }
}
