using System.Windows.Forms;
namespace Snow { }
