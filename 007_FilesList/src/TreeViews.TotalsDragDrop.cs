/*
 * Summarizes tree nodes into a totals table for display, saves the tree to a file, and lets nodes
 * be reordered by drag and drop. SaveTreeData optionally saves the template grid, then
 * CollectNodeRows fills NodeTable with a name row and a totals row for each chosen node.
 * WriteNodeRow reads QuantityTotal and PriceTotal after calling SumColumns. A completed drop
 * inserts a clone before the target node and calls ToDatatable, which serializes the tree to
 * FilePath, or deletes that file when the tree is empty.
 */
using DataTables;
using System;
using System.Data;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
namespace FilesList
{
    public partial class TreeViews : TreeView
    {
        private void WriteNodeRow(TreeNode n)
        {
            DataRow dr = NodeTable.NewRow();
            dr["节点"] = n.Text;
            NodeTable.Rows.Add(dr);
            SumColumns(n, n.Text);
            dr = NodeTable.NewRow();
            dr["颜色"] = "#FFFFE4E1";
            dr["合计"] = Math.Round(QuantityTotal, 3);
            dr["偏移"] = Math.Round(PriceTotal, 3);
            NodeTable.Rows.Add(dr);
            // Zeroing the totals keeps the next node's totals from including this node's values.
            QuantityTotal = 0;
            PriceTotal = 0;
        }

        private void CollectNodeRows()
        {
            NodeTable = new DataTable();
            NodeTable.Columns.Add("节点", System.Type.GetType("System.String"));
            NodeTable.Columns.Add("合计", System.Type.GetType("System.String"));
            NodeTable.Columns.Add("偏移", System.Type.GetType("System.String"));
            NodeTable.Columns.Add("颜色", System.Type.GetType("System.String"));
            // With checkbox mode off, only SelectedNode is summarized; with it on, only checked
            // top-level nodes are, and their child nodes' checks are ignored.
            if (!TableSetup.bool_checked)
            {
                WriteNodeRow(SelectedNode);
                return;
            }
            foreach (TreeNode n in Nodes)
            {
                if (n.Checked) WriteNodeRow(n);
            }
        }

        private void SaveTreeData()
        {
            if (TableSetup.bool_save)
            {
                TemplateGrid.SaveTable(TemplateGrid, m_setup.Open_path, "");
            }
            CollectNodeRows();
            // An empty table means checkbox mode is on and no top-level node is checked, so an
            // error message is shown instead of the form.
            if (NodeTable.Rows.Count != 0)
            {
                NumForm NF = new NumForm();
                NF.dt = NodeTable;
                NF.Show();
                return;
            }
            MessageBox.Show("文件节点存在错误! ", "文件内容修改错误", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
        }

        public void ToDatatable(int n = 0)
        {
            // An empty tree removes the saved file rather than writing an empty table.
            if (Nodes.Count <= 0)
            {
                if (File.Exists(FilePath)) File.Delete(FilePath);
                return;
            }

            DataTable dt = new DataTable();
            dt.Columns.Add("节点", System.Type.GetType("System.String"));
            dt.Columns.Add("子节点", System.Type.GetType("System.String"));
            dt.Columns.Add("颜色", System.Type.GetType("System.String"));
            NodeToTable(Nodes, dt);
            BinarySerialize(FilePath, dt);
        }

        private void OnItemDrag(object n, ItemDragEventArgs o)
        {
            //拖动时传递的值   
            if (o.Button == MouseButtons.Left) //只允许左键拖动
                DoDragDrop(o.Item, DragDropEffects.Move);
        }
        void OnDragEnter(object n, DragEventArgs o)
        {
            //过滤符合拖动格式的数据对象          
            if (!o.Data.GetDataPresent("System.Windows.Forms.TreeNode")) ///当拖动对象不是TreeNode时，不允许进入TreeView          
            {
                o.Effect = DragDropEffects.None;
                return;
            }
            o.Effect = DragDropEffects.Move;    //允许进入时，设置成移动方式                 
        }
        void OnDragDrop(object n, DragEventArgs o)
        {
            TreeNode t = (TreeNode)o.Data.GetData("System.Windows.Forms.TreeNode");
            //获取拖动的node      

            Point p = ((TreeView)n).PointToClient(new Point(o.X, o.Y));
            //获取拖动点的坐标      

            TreeNode sNode = this.GetNodeAt(p);
            TreeNode dNode = (TreeNode)t.Clone();   //根据被拖动node克隆一个新node                    
            // Only a drop onto a sibling with the same parent is accepted; a drop on empty space
            // or another branch does nothing.
            if (sNode == null || sNode.Parent != t.Parent) return;
            if (t.Level != 0)
            {
                // Inserting at the target's index places the clone before the target. With
                // siblings a, b, c, d, dropping d on b gives a, d', b, c, d, and removing d leaves
                // a, d', b, c.
                sNode.Parent.Nodes.Insert(sNode.Index, dNode);
            }
            else
            {
                Nodes.Insert(sNode.Index, dNode);
            }
            SelectedNode = dNode;
            // The original is removed only after the insert, so sNode.Index still pointed at the
            // target when the clone was inserted.
            t.Remove();
            ToDatatable(0);
        }
    }
}
