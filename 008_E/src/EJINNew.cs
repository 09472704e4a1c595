using System;
using System.Drawing;
using System.Windows.Forms;

namespace EBNews
{
    /// <summary>
    /// The announcement dialog that UpNews shows modally (its designer file is lost): the text
    /// handed in, read-only, and an OK button.
    /// </summary>
    public class EJINNew : Form
    {
        private TextBox newsTextBox;
        private Button okButton;

        public EJINNew(string news)
        {
            newsTextBox = new TextBox();
            okButton = new Button();
            newsTextBox.Multiline = true;
            newsTextBox.ReadOnly = true;
            newsTextBox.ScrollBars = ScrollBars.Vertical;
            newsTextBox.Dock = DockStyle.Fill;
            newsTextBox.Text = news;
            okButton.Text = "确定";
            okButton.Dock = DockStyle.Bottom;
            okButton.DialogResult = DialogResult.OK;
            AcceptButton = okButton;
            ClientSize = new Size(420, 260);
            Controls.Add(newsTextBox);
            Controls.Add(okButton);
            StartPosition = FormStartPosition.CenterScreen;
            Text = "公告";
        }
    }
}
