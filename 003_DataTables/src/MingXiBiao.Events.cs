using System.Windows.Forms;
using Publics;
using DataTables;

namespace DataTables
{
    partial class MingXiBiao : E_dgv
    {
    }
}
