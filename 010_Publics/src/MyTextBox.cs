using System.Windows.Forms;

namespace Publics
{
  public class MyTextBox : System.Windows.Forms.TextBox
  {
    /// <summary>
    /// Each constructor overwrites this, so it holds the most recently created box, starting with
    /// the static one.
    /// </summary>
    public static MyTextBox Instance;

    public MyTextBox()
    {
      ContextMenuStrip menu = new ContextMenuStrip();
      Instance = this;
      // An empty strip replaces the default edit menu.
      Instance.ContextMenuStrip = menu;
    }

    static MyTextBox()
    {
      Instance = new MyTextBox();
    }
  }
}
