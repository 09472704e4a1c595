using System.Data;
using System.Windows.Forms;

namespace DataTables
{
    public partial class MingXiBiao : E_dgv
    {
        /// <summary>
        /// Gives an empty grid the columns of a detail table, as E_Table.CreateDataTable lays
        /// them out; the widths come from GlobalSetup.CountList where it holds one.
        /// </summary>
        public void NewTable()
        {
            DataTable table = E_Table.CreateDataTable();
            string[] names = new string[table.Columns.Count];
            int[] widths = new int[names.Length];
            for (int i = 0; i < names.Length; i++)
            {
                names[i] = table.Columns[i].ColumnName;
                var list = Publics.GlobalSetup.CountList;
                widths[i] = list != null && i < list.Count ? list[i] : 100;
            }
            NewTable(names, names, widths);
        }
    }
}
