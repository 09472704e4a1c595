using Snow;
using System.Windows.Forms;

namespace Template
{
}
