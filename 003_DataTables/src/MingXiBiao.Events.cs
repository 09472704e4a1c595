using System.Windows.Forms;
using Publics;
using DataTables;

namespace DataTables
{
    partial class MingXiBiao : E_dgv
    {
        /// <summary>
        /// The detail table's own editor box and the handlers of its painting, editing, keys and
        /// sizes, which no designer code in the tree attaches.
        /// </summary>
        public MingXiBiao()
        {
            txt_input = new TextBox { Visible = false, BorderStyle = BorderStyle.None };
            Controls.Add(txt_input);
            AddTextChangedHandler(txt_input, new System.EventHandler(textBox1_TextChanged));
            txt_input.PreviewKeyDown += tex_PreviewKeyDown;
            CellPainting += dataGridView2_CellPainting;
            CellMouseDown += dataGridView_CellMouseDown;
            CellEndEdit += dgvData_CellEndEdit;
            EditingControlShowing += MingXiBiao_EditingControlShowing;
            KeyDown += MingXiBiao_KeyDown;
            MouseDown += MingXiBiao_MouseDown;
            RowHeightChanged += dgv1_RowHeightChanged;
            ColumnWidthChanged += dgv1_ColumnWidthChanged;
            Scroll += Form2_Scroll;
        }
    }
}
