using System;
using System.Windows.Forms;
using PrireFen.CaptureImage;

namespace CaptureImageToolDemo
{
    /// <summary>
    /// The screen-capture window that MainForm opens (its designer file is lost), over 002's
    /// capture dialog: the button opens it, and the region it returns is shown below.
    /// </summary>
    public class FormCSharpWinDemo : Form
    {
        public DataGridView dgv;
        public string xm;
        private Button captureButton;
        private PictureBox picture;

        public FormCSharpWinDemo()
        {
            captureButton = new Button();
            picture = new PictureBox();
            captureButton.Text = "截图";
            captureButton.Dock = DockStyle.Top;
            captureButton.Click += new EventHandler(OnCaptureClick);
            picture.Dock = DockStyle.Fill;
            picture.SizeMode = PictureBoxSizeMode.Zoom;
            Controls.Add(picture);
            Controls.Add(captureButton);
            Text = "截图";
        }

        private void OnCaptureClick(object sender, EventArgs e)
        {
            using (CaptureImageTool tool = new CaptureImageTool())
            {
                if (tool.ShowDialog() == DialogResult.OK)
                {
                    picture.Image = tool.Image;
                }
            }
        }
    }
}
