using System.Windows.Forms;

namespace DataTables
{
    public partial class MoBan : E_dgv
    {
        /// <summary>
        /// The template grid's overlay edit box and the handlers of its painting, clicks, row
        /// heights, column widths and menu, which no designer code in the tree attaches.
        /// </summary>
        public MoBan()
        {
            fuweit = new TextBox { Visible = false, BorderStyle = BorderStyle.None };
            Controls.Add(fuweit);
            fuweit.PreviewKeyDown += dataGridView_PreviewKeyDown;
            fuweit.Validating += dataGridView_Validating;
            CellPainting += dataGridView_CellPainting;
            CellMouseDown += dataGridView_CellMouseDown;
            RowHeightChanged += dataGridView_RowHeightChanged;
            ColumnWidthChanged += dataGridView_ColumnWidthChanged;
            contextMenuStrip1.ItemClicked += contextMenu_ItemClicked;
        }
    }
}
