/*
 * Handles two SimpleCompute events: a combo box selection fills textBox1 with a blank, a fixed
 * text or a lap length computed from the current grid row, and a label click swaps label3's text.
 */
using System;
using System.Windows.Forms;
using Publics;
using System.Web.Script.Serialization;
using System.Web;

using nqpOtXOo470rCyblmb;
namespace DataTables
{
    public partial class SimpleCompute : System.Windows.Forms.Form
    {
        /// <summary>
        /// Checks comboBox3's text against three looked-up strings in turn; any other selection
        /// leaves textBox1 unchanged.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        private void comboBox3_SelectedIndexChanged(object e, EventArgs f)
        {
            if (StringEquals(GetControlText(comboBox3), qAu11ncqB4T8O9KPkm.Y1F3i8yoos(3652)))
            {
                E_dgv.SetControlText(textBox1, "");
                return;
            }

            if (StringEquals(GetControlText(comboBox3), qAu11ncqB4T8O9KPkm.Y1F3i8yoos(3660)))
            {
                E_dgv.SetControlText(textBox1, qAu11ncqB4T8O9KPkm.Y1F3i8yoos(3668));
                return;
            }

            if (!StringEquals(GetControlText(comboBox3), qAu11ncqB4T8O9KPkm.Y1F3i8yoos(3678)))
            {
                return;
            }

            // Uses the band index of the current row; a null cell in the checked column also
            // leaves textBox1 unchanged.
            int rowIndex = GetBandIndex(GetGridCurrentRow(dataGridView));
            if (GetCellValue(GetGridCellByColumnName(dataGridView, qAu11ncqB4T8O9KPkm.Y1F3i8yoos(3686), rowIndex)) == null)
            {
                return;
            }

            // Passes a cell's text, textBox5's text and comboBox5 parsed as a float to
            // MethodsGetLapLength, then shows the result as text.
            E_dgv.SetControlText(textBox1, ConcatSingleObject((object)MethodsGetLapLength(methods, ConcatSingleObject(GetCellValue(GetGridCellByColumnName(dataGridView, qAu11ncqB4T8O9KPkm.Y1F3i8yoos(3714), rowIndex))), GetControlText(textBox5), ParseFloat(GetControlText(comboBox5)))));
        }

        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        private void label3_Click(object e, EventArgs f)
        {
            // Shows a second text when label3 holds the first, and a third for any other text.
            if (StringEquals(GetControlText(label3), qAu11ncqB4T8O9KPkm.Y1F3i8yoos(3742)))
            {
                E_dgv.SetControlText(label3, qAu11ncqB4T8O9KPkm.Y1F3i8yoos(3752));
            }
            else
            {
                E_dgv.SetControlText(label3, qAu11ncqB4T8O9KPkm.Y1F3i8yoos(3762));
            }
        }
    }
}
