/*
 * Marks tree nodes' icons along two backslash-separated paths, builds path text by climbing from a
 * node to its root, and walks the tree recursively to gather data from per-leaf XML files.
 * CollectRows and SumColumns share the CachedText field: each clears it, fills it through
 * AppendNodeText, then uses it both to build a file path under BasePath and to derive a relative
 * label. CollectRows appends row lists to ItemList, while SumColumns adds into QuantityTotal and
 * PriceTotal and adds a row to NodeTable. When the checked-only setup flag is on, unchecked nodes
 * and their whole subtrees are skipped.
 */
using System;
using System.Windows.Forms;

using System.Collections;
using System.Data;

namespace FilesList
{
    public partial class TreeViews : TreeView
    {
        //按路径设置节点图标-------------------------------------
        private void ApplyPathSelection(string treePath, string ctlFilepath)
        {
            int k = 0;
            int i = 0;
            string[] tab = treePath.Split('\\');
            // iArr keeps the index matched at each depth, with -1 meaning no match, which keeps
            // level 1 from being searched.
            int[] iArr = new int[tab.Length];
            try
            {
                // The loop stops before the last segment and acts only on depths 0 and 1, so
                // "A\B\C" gives root A image 0 and its child B image 2, while a bare "A" changes
                // nothing.
                for (i = 0; i < tab.Length - 1; i++)
                {
                    if (i == 0)
                    {
                        iArr[i] = -1;
                        for (k = 0; k < this.Nodes.Count; k++)
                        {
                            if (string.Equals(this.Nodes[k].Text, tab[i]))
                            {
                                this.Nodes[k].ImageIndex = 0;
                                iArr[i] = k;
                                break;
                            }
                        }
                    }
                    else if (i == 1 && iArr[0] > -1)
                    {
                        iArr[i] = -1;
                        for (k = 0; k < this.Nodes[iArr[0]].Nodes.Count; k++)
                        {
                            if (string.Equals(this.Nodes[iArr[0]].Nodes[k].Text, tab[i]))
                            {
                                this.Nodes[iArr[0]].Nodes[k].ImageIndex = 2;
                                iArr[i] = k;
                                break;
                            }
                        }
                    }
                }
            }
            catch { }

            // This pass covers every segment but still acts only on the first two: "A\B" gives
            // root A image 1 and child B image 6 or 3.
            string[] FilepathArrary = ctlFilepath.Split('\\');
            int[] jxml_x_node = new int[FilepathArrary.Length];
            for (i = 0; i < FilepathArrary.Length; i++)
            {
                if (i == 0)
                {
                    jxml_x_node[i] = -1;
                    for (k = 0; k < this.Nodes.Count; k++)
                    {
                        if (string.Equals(this.Nodes[k].Text, FilepathArrary[i]))
                        {
                            this.Nodes[k].ImageIndex = 1;
                            jxml_x_node[i] = k;
                            break;
                        }
                    }
                }
                else if (i == 1 && jxml_x_node[0] > -1)
                {
                    for (k = 0; k < this.Nodes[jxml_x_node[0]].Nodes.Count; k++)
                    {
                        TreeNode node = this.Nodes[jxml_x_node[0]].Nodes[k];
                        if (string.Equals(node.Text, FilepathArrary[i]))
                        {
                            string key = node.Name;
                            // The matched child's Name picks image 6 for one fixed value and image
                            // 3 for any other.
                            node.ImageIndex = key == AppStrings.StringLookup.N0PArKYgxN(2078) ? 6 : 3;
                            jxml_x_node[i] = k;
                            break;
                        }
                    }
                }
            }
        }

        //由节点向上生成路径文本
        private void AppendNodeText(TreeView tv, TreeNode imgnode)
        {
            // Recursion prepends a separator and the node's own text at each level, and the root's
            // text goes in last with no separator. For C under B under root A, the result is A,
            // sep, B, sep, C. Callers must clear CachedText first, since this only prepends.
            TreeNode parent = imgnode.Parent;
            if (parent != null)
            {
                CachedText = CachedText.Insert(0, AppStrings.StringLookup.N0PArKYgxN(2090) + imgnode.Text);
                AppendNodeText(tv, parent);
            }
            else
            {
                CachedText = CachedText.Insert(0, imgnode.Text);
            }
        }

        /// <summary>
        /// Prepends each ancestor's text followed by a separator, leaving out the node itself. For
        /// C under B under A, CachedLabel gains A, sep, B, sep. A root node adds nothing.
        /// </summary>
        private void AppendNodeKey(TreeView tv, TreeNode imgnode)
        {
            TreeNode parent = imgnode.Parent;
            if (parent == null)
            {
                return;
            }
            CachedLabel = CachedLabel.Insert(0, parent.Text + AppStrings.StringLookup.N0PArKYgxN(2096));
            AppendNodeKey(tv, parent);
        }

        private void CollectRows(TreeNode n, string 任务名称, string[] tab, int[] iArr)
        {
            for (int i = 0; i < n.Nodes.Count; i++)
            {
                if (DataTables.TableSetup.bool_checked && !n.Nodes[i].Checked)
                {
                    continue;
                }
                // Only nodes whose Name equals a fixed marker are treated as leaves with a table
                // file. Every other node is descended into.
                if (n.Nodes[i].Name != AppStrings.StringLookup.N0PArKYgxN(2318))
                {
                    CollectRows(n.Nodes[i], 任务名称, tab, iArr);//循环
                    continue;
                }

                // Cleared because AppendNodeText only prepends to what is already there.
                CachedText = "";
                AppendNodeText(this, n.Nodes[i]);
                DataTable table = this.TemplateGrid.XmlToDataTable_mb(BasePath + CachedText + AppStrings.StringLookup.N0PArKYgxN(2330));
                // Leaves whose table has no rows add nothing to ItemList.
                if (table.Rows.Count <= 0)
                {
                    continue;
                }

                // Each entry holds ten items in this order: a fixed string, the table, both path
                // arrays, the constant 30, a setup value, the task name, the relative path twice,
                // and another setup value.
                ArrayList row = new ArrayList();
                row.Add(AppStrings.StringLookup.N0PArKYgxN(2342));
                row.Add(table);
                row.Add(tab);
                row.Add(iArr);
                row.Add(30);
                row.Add(this.m_setup.Lb_bt);
                row.Add(任务名称);
                // Strips the task-name prefix, then swaps one fixed substring for another.
                string reg = CachedText.Replace(任务名称 + AppStrings.StringLookup.N0PArKYgxN(2350), "");
                reg = reg.Replace(AppStrings.StringLookup.N0PArKYgxN(2356), AppStrings.StringLookup.N0PArKYgxN(2362));
                row.Add(reg);
                row.Add(reg);
                row.Add(this.m_setup.Hxdy);
                this.ItemList.Add(row);
            }
        }

        //统计工程量和标底
        private void SumColumns(TreeNode n, string 任务名称)
        {
            for (int i = 0; i < n.Nodes.Count; i++)
            {
                if (DataTables.TableSetup.bool_checked && !n.Nodes[i].Checked)
                {
                    continue;
                }
                if (n.Nodes[i].Name != AppStrings.StringLookup.N0PArKYgxN(2368))
                {
                    SumColumns(n.Nodes[i], 任务名称);//循环
                    continue;
                }

                CachedText = "";
                AppendNodeText(this, n.Nodes[i]);
                // Element 0 is summed into QuantityTotal, element 1 into PriceTotal, and element 2
                // is only shown when above 1. The totals are only added to here.
                float[] 统计 = this.TemplateGrid.XmlToNum(BasePath + CachedText + AppStrings.StringLookup.N0PArKYgxN(2380));
                this.QuantityTotal = this.QuantityTotal + 统计[0];
                this.PriceTotal = this.PriceTotal + 统计[1];

                DataRow dr = this.NodeTable.NewRow();
                dr[AppStrings.StringLookup.N0PArKYgxN(2392)] = CachedText.Replace(任务名称 + AppStrings.StringLookup.N0PArKYgxN(2400), "");
                // Rounded to three decimals, so 12.34567 is stored as 12.346.
                dr[AppStrings.StringLookup.N0PArKYgxN(2406)] = Math.Round(统计[0], 3);
                dr[AppStrings.StringLookup.N0PArKYgxN(2416)] = Math.Round(统计[1], 3);
                // For a value of 2, the cell gets the 2 wrapped between two fixed strings. Values
                // of 1 or less leave the cell unset.
                if (统计[2] > 1)
                {
                    dr[AppStrings.StringLookup.N0PArKYgxN(2424)] = AppStrings.StringLookup.N0PArKYgxN(2432) + 统计[2] + AppStrings.StringLookup.N0PArKYgxN(2442);
                }
                this.NodeTable.Rows.Add(dr);
            }
        }
    }

}
