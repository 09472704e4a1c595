/*
 * Drives the template tree through the Window harness. Folders made on disk under Window.Base are
 * read into nodes by RefreshTreeView. Mouse, drag, label-edit and menu handlers are reached by
 * calling the tree's non-public On methods through Window.Call or Window.Menu. Modal boxes the
 * tree raises are answered by the harness timer and logged in Told as caption:text, which the
 * tests check to see whether a prompt appeared. The tests share the static flags in TableSetup and
 * the same folders beside the program folder, which each Window wipes on creation and disposal, so
 * the assembly runs them one at a time.
 */
using System;
using System.Data;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using DataTables;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]
namespace FilesList.Tests
{
    public class TreeViewsTests
    {
        /// <summary>
        /// Keeps the tree's own order, for the test where the order is what gets checked.
        /// </summary>
        static string[] Texts(TreeNodeCollection nodes) => nodes.Cast<TreeNode>().Select(n => n.Text).ToArray();

        // Folders come in the file system's order.
        static string[] Sorted(TreeNodeCollection nodes) => Texts(nodes).OrderBy(t => t).ToArray();

        [Fact]
        public void RefreshTreeView_ShowsTheFolders_AndOpensTheStoredTemplate()
        {
            using (Window w = new Window())
            {
                // Node A is the folder Base/A; its children are read from Base + "A".
                Window.Dirs("/A", "/D", "A/B", "A/C");
                // The rows 1,2 and 3,4 become grid rows 0 and 1, so Grid[0, 1] (column 0 of row 1)
                // reads 3 once the template is opened.
                Window.Template(Window.Base + "A2090B", "1,2", "3,4");
                // A2090B is the path of node A/B (its texts joined by 2090), so refreshing opens
                // this template.
                w.Setup.Open_path = "A2090B";
                // The unsaved flag and the Save button are both set beforehand, so the asserts
                // below show that opening the template clears them.
                TableSetup.bool_save = true;
                w.Save.Enabled = true;
                w.Tree.RefreshTreeView();

                Assert.Equal(new[] { "A", "D" }, Sorted(w.Tree.Nodes));
                Assert.Equal(new[] { "B", "C" }, Sorted(w.Node("A").Nodes));
                // Folder nodes get images 0/1 at the top level and 2/3 one level down.
                Assert.Equal(new[] { 0, 1 }, new[] { w.Node("A").ImageIndex, w.Node("A").SelectedImageIndex });
                Assert.Equal(new[] { 2, 3 }, new[] { w.Node("A", "B").ImageIndex, w.Node("A", "B").SelectedImageIndex });
                Assert.Equal("3", w.Grid[0, 1].Value);
                // No box was shown: opening the stored template during the refresh asks nothing.
                Assert.Empty(w.Told);
                Assert.Equal("A2090B", w.Label.Text);
                Assert.False(TableSetup.bool_save);
                Assert.False(w.Save.Enabled);
            }
        }

        static void Click(Window w, TreeNode n, MouseButtons b)
        {
            // The click is delivered by calling the tree's non-public OnNodeMouseClick with a
            // one-click event at (0, 0).
            Window.Call(w.Tree, "OnNodeMouseClick", new TreeNodeMouseClickEventArgs(n, b, 1, 0, 0));
        }

        [Fact]
        public void ClickOnTemplate_AsksToSaveTheChangedOne_ThenOpensIt_RightClickMenuByDepth()
        {
            using (Window w = new Window())
            {
                Window.Dirs("/A", "A/B");
                Window.Template(Window.Base + "A2090B", "5,6");
                w.Tree.RefreshTreeView();
                TreeNode b = w.Node("A", "B");
                // The tag PrepareFileNode gives a template file's node.
                b.Tag = "644";
                // A different template is open and marked changed, so clicking B must first ask
                // about saving it.
                w.Setup.Open_path = "D2090E";
                TableSetup.bool_save = true;
                // The empty file carries the open path D2090E in its name; Clean removes it
                // because its suffix after the program folder starts with 656.
                File.WriteAllText(Window.Start + "656D2090E670", "");
                w.Answer(DialogResult.No);
                Click(w, b, MouseButtons.Left);

                // Exactly one box appeared; the clicked template then opened and the changed flag
                // was cleared.
                Assert.Equal("708:682", Assert.Single(w.Told));
                Assert.Same(b, w.Tree.SelectedNode);
                Assert.Equal("A2090B", w.Setup.Open_path);
                Assert.Equal("5", w.Grid[0, 0].Value);
                Assert.False(TableSetup.bool_save);

                // The menu depends on the depth of the right-clicked node: ten items for a
                // top-level node, seven for a template node.
                Click(w, w.Node("A"), MouseButtons.Right);
                Assert.Equal(10, w.Tree.contextMenuStrip2.Items.Count);
                Assert.Equal("720", w.Tree.contextMenuStrip2.Items[0].Text);
                Click(w, b, MouseButtons.Right);
                Assert.Equal(new[] { "834", "850", "862", "876", "884", "892", "900" }, w.Tree.contextMenuStrip2.Items.Cast<ToolStripItem>().Select(i => i.Text));
                // A right click below the nodes gives the four items of the empty area.
                Window.Call(w.Tree, "OnMouseDown", new MouseEventArgs(MouseButtons.Right, 1, 5, w.Tree.Height - 5, 0));
                Assert.Equal(new[] { "598", "614", "626", "636" }, w.Tree.contextMenuStrip2.Items.Cast<ToolStripItem>().Select(i => i.Text));
                // Hides the strip so it does not stay open after the test.
                w.Tree.contextMenuStrip2.Hide();
            }
        }

        [Fact]
        public void MenuCommands_ExpandAll_CheckBoxes_CopyPasteFolder_Delete()
        {
            using (Window w = new Window())
            {
                // A2090B is the on-disk folder of node A/B, the folder that gets copied below.
                Window.Dirs("/A", "/D", "A/B", "A2090B");
                w.Tree.RefreshTreeView();
                w.Tree.SelectedNode = w.Node("A");
                // Menu adds an item with the given text and raises ItemClicked, so the text picks
                // the handler; here it expands the selected node, and the next one turns on check
                // boxes.
                w.Menu("1278");
                Assert.True(w.Node("A").IsExpanded);
                w.Menu("1288");
                Assert.True(w.Tree.CheckBoxes);
                Assert.True(TableSetup.bool_checked);

                w.Tree.SelectedNode = w.Node("A", "B");
                // Copy on A/B, then paste on D: the copy is named B2012 and its folder is made as
                // Base + D1970B2012.
                w.Menu("1330");
                w.Tree.SelectedNode = w.Node("D");
                w.Menu("1338");
                TreeNode copy = w.Node("D", "B2012");
                Assert.True(Directory.Exists(Window.Base + "D1970B2012"));
                Assert.Equal(new[] { 6, 7 }, new[] { copy.ImageIndex, copy.SelectedImageIndex });
                // The copy was pasted once: a second paste finds nothing to copy.
                w.Menu("1338");
                Assert.Single(w.Node("D").Nodes);

                // The delete removes the folder at the node's path, D2090B2012, so that folder is
                // made first.
                Window.Dirs("D2090B2012");
                w.Tree.SelectedNode = copy;
                w.Menu("删除");
                Assert.Empty(w.Node("D").Nodes);
                Assert.False(Directory.Exists(Window.Base + "D2090B2012"));
                // The confirmation's text, after the caption and colon, names the deleted node
                // B2012.
                Assert.Equal("1454B2012" + "1470", w.Told[0].Split(':')[1]);
            }
        }

        [Fact]
        public void FormAdds_AddsBuildingFloorAndTemplate_EachUnderTheLast()
        {
            using (Window w = new Window())
            {
                Window.Dirs("");
                // 008 hands on a label's text; the kinds are told apart by hidden ids in it.
                w.Tree.FormAdds("1806栋1624");
                TreeNode building = Assert.Single(w.Tree.Nodes.Cast<TreeNode>());
                // The building's text is the given text with 1 appended, and its folder is Base +
                // 1618 + that text.
                Assert.Equal("1806栋16241", building.Text);
                Assert.True(Directory.Exists(Window.Base + "16181806栋16241"));

                w.Tree.FormAdds("1830层1906");
                TreeNode floor = Assert.Single(building.Nodes.Cast<TreeNode>());
                Assert.Equal(new[] { "1830层19061", "2", "3" }, new[] { floor.Text, floor.ImageIndex.ToString(), floor.SelectedImageIndex.ToString() });
                // The floor's folder sits inside the building's folder and is named after the same
                // pattern.
                Assert.True(Directory.Exists(Window.Base + "1806栋162411918" + "16181830层19061"));

                TableSetup.bool_save = true;
                // Adding a template selects it and opens it at once, and the unsaved flag set just
                // before is cleared.
                w.Tree.FormAdds("1892");
                TreeNode template = Assert.Single(floor.Nodes.Cast<TreeNode>());
                Assert.Same(template, w.Tree.SelectedNode);
                Assert.Equal("17801", template.Text);
                Assert.Equal(6, template.ImageIndex);
                // The open path joins the building, floor and template texts.
                Assert.Equal("1806栋162412090" + "1830层19061" + "17521", w.Setup.Open_path);
                Assert.Equal("1730", w.Grid.textBox_xtcs.Text);
                Assert.False(TableSetup.bool_save);
                Assert.False(w.Save.Enabled);
            }
        }

        [Fact]
        public void Statistics_ListTheSelectedNodeAndItsTotals_InNumForm()
        {
            using (Window w = new Window())
            {
                Window.Dirs("/A", "A/B");
                w.Tree.RefreshTreeView();
                w.Tree.SelectedNode = w.Node("A");
                w.Menu("1380");
                // The statistics window is found among the open forms, since the menu handler does
                // not return it.
                NumForm f = Application.OpenForms.OfType<NumForm>().Single();
                // Closing in finally keeps a failed assert from leaving the window open for the
                // next test.
                try
                {
                    // Rows fill after the window shows, so the test waits up to 1 s for A and its
                    // child B.
                    Window.Pump(() => f.grid.RowCount == 2, 1000);
                    Assert.Equal("A", f.grid[0, 0].Value);
                    Assert.Equal("0", f.grid[1, 1].Value);
                    Assert.False(f.grid.Columns["颜色"].Visible);
                    // The unchecked cast turns the ARGB value into the negative int that ToArgb
                    // returns for it; row 1 is the child B.
                    Assert.Equal(unchecked((int)0xFFFFE4E1), f.grid.Rows[1].DefaultCellStyle.BackColor.ToArgb());
                }
                finally { f.Close(); }
            }
        }

        [Fact]
        public void DragOntoASibling_MovesTheNodeBeforeIt_AndSavesTheOrder()
        {
            using (Window w = new Window())
            {
                Window.Dirs("/A", "/D", "A/B");
                w.Tree.RefreshTreeView();
                TreeNode a = w.Node("A"), d = w.Node("D");
                // The file system decides whether A or D comes first, so the swap makes a the
                // earlier node and d the later one.
                if (a.Index > d.Index) { TreeNode x = a; a = d; d = x; }
                w.Tree.ExpandAll();
                // Expanding and pumping lays the nodes out, so a.Bounds holds a real position.
                Window.Pump(() => false, 100);
                // DragEventArgs carries screen coordinates, so a point two pixels inside a's label
                // is converted from tree coordinates.
                System.Drawing.Point p = w.Tree.PointToScreen(new System.Drawing.Point(a.Bounds.X + 2, a.Bounds.Y + 2));
                Window.Call(w.Tree, "OnDragDrop", w.Tree, new DragEventArgs(new DataObject(d), 0, p.X, p.Y, DragDropEffects.Move, DragDropEffects.Move));

                Assert.Equal(new[] { d.Text, a.Text }, Texts(w.Tree.Nodes));
                // The saved order is a DataTable stored at Start + 516, with each row joined by /:
                // A with two empty fields reads A//, and B under A reads A/B/.
                DataTable saved = (DataTable)w.Tree.BinaryDeserialize(Window.Start + "516");
                string[] rows = saved.Rows.Cast<DataRow>().Select(r => string.Join("/", r.ItemArray)).ToArray();
                // When A was the later node, it moves first and its child row follows it;
                // otherwise D moves ahead of A.
                string[] expected = d.Text == "A" ? new[] { "A//", "A/B/", "D//" } : new[] { "D//", "A//", "A/B/" };
                Assert.Equal(expected, rows);
            }
        }

        [Fact]
        public void CheckingANode_ChecksAllBelowIt()
        {
            using (Window w = new Window())
            {
                // Folder A2046B/C gives node C under A/B, two levels below A.
                Window.Dirs("/A", "A/B", "A2046B/C");
                w.Tree.RefreshTreeView();
                w.Tree.CheckBoxes = true;
                // Checking A reaches C two levels down, and unchecking A clears the levels below
                // it.
                w.Node("A").Checked = true;
                Assert.True(w.Node("A", "B", "C").Checked);
                w.Node("A").Checked = false;
                Assert.False(w.Node("A", "B").Checked);
            }
        }

        [Fact]
        public void LabelEdit_RenamesTheFolder_AndTheOpenPath_RefusesBadNames()
        {
            using (Window w = new Window())
            {
                Window.Dirs("/A", "A/B", "A2090B");
                w.Tree.RefreshTreeView();
                w.Setup.Open_path = "A2090B";
                // The new label has spaces around it; the renamed folder and the open path show
                // them trimmed.
                NodeLabelEditEventArgs e = new NodeLabelEditEventArgs(w.Node("A", "B"), " B9 ");
                Window.Call(w.Tree, "OnAfterLabelEdit", e);
                Assert.True(Directory.Exists(Window.Base + "A2090B9"));
                Assert.False(Directory.Exists(Window.Base + "A2090B"));
                Assert.Equal("A2090B9", w.Setup.Open_path);
                Assert.False(e.CancelEdit);

                w.Node("A").BeginEdit();
                // A name containing ':' is refused: the edit is cancelled and one box is shown.
                e = new NodeLabelEditEventArgs(w.Node("A"), "x:y");
                Window.Call(w.Tree, "OnAfterLabelEdit", e);
                Assert.True(e.CancelEdit);
                Assert.Single(w.Told);
            }
        }

        [Fact]
        public void ToExcel_WritesAWorkbookInTheProgramFolder()
        {
            using (Window w = new Window())
            {
                Window.Dirs("/A");
                w.Tree.RefreshTreeView();
                w.Tree.SelectedNode = w.Node("A");
                w.Menu("转换为Excel");
                // Each Window deletes every .xls in the program folder when it is created, so a
                // single file here is the one just written.
                Assert.Single(Directory.GetFiles(Window.Start, "*.xls"));
            }
        }
    }
}
