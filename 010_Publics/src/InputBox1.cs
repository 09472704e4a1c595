/*
 * Shows a small fixed-size modal dialog with a prompt label, one text box and OK and Cancel
 * buttons, and returns what the user typed. Each static ShowInputBox overload builds a fresh form
 * and replaces the caption, prompt and default text only when the given string is not blank, then
 * blocks on ShowDialog. Enter in the text box acts as OK and Escape acts as Cancel. Only the OK
 * path sets DialogResult.OK, so any other way of closing the dialog yields an empty string.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Publics
{
    public partial class InputBox1 : Form
    {
        private Label lblPrompt;
        private TextBox txtInput;
        private Button btnOk;
        private Button btnCancel;
        private Container components;

        public InputBox1()
        {
            this.components = null;
            LYXk5Icaa2nburaRNbc(this);
            this.InitializeComponent();
            // Keeps the dialog above other windows so the prompt is not hidden behind the caller's
            // form.
            this.TopMost = true;
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && this.components != null)
            {
                this.components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.lblPrompt = new Label();
            this.txtInput = new TextBox();
            this.btnOk = new Button();
            this.btnCancel = new Button();
            this.SuspendLayout();
            this.lblPrompt.BackColor = SystemColors.ButtonFace;
            this.lblPrompt.FlatStyle = FlatStyle.System;
            this.lblPrompt.Font = new Font(StringTable.StringLookup.pIFxCpRCA9(27672), 9f, FontStyle.Regular, GraphicsUnit.Point, 134);
            this.lblPrompt.ForeColor = Color.Gray;
            this.lblPrompt.Location = new Point(20, 12);
            this.lblPrompt.Name = StringTable.StringLookup.pIFxCpRCA9(27680);
            this.lblPrompt.Size = new Size(250, 49);
            this.lblPrompt.TabIndex = 1;
            this.lblPrompt.Text = StringTable.StringLookup.pIFxCpRCA9(27704);
            this.lblPrompt.TextAlign = ContentAlignment.MiddleLeft;
            this.txtInput.Location = new Point(20, 35);
            this.txtInput.Name = StringTable.StringLookup.pIFxCpRCA9(27742);
            this.txtInput.Size = new Size(260, 21);
            this.txtInput.TabIndex = 2;
            this.txtInput.KeyDown += this.TextBoxKeyDown;
            this.btnOk.Location = new Point(60, 65);
            this.btnOk.Name = StringTable.StringLookup.pIFxCpRCA9(27770);
            this.btnOk.Size = new Size(70, 23);
            this.btnOk.TabIndex = 3;
            this.btnOk.Text = StringTable.StringLookup.pIFxCpRCA9(27798);
            this.btnOk.UseVisualStyleBackColor = true;
            this.btnOk.Click += this.OkClick;
            this.btnCancel.Location = new Point(170, 65);
            this.btnCancel.Name = StringTable.StringLookup.pIFxCpRCA9(27808);
            this.btnCancel.Size = new Size(70, 23);
            this.btnCancel.TabIndex = 4;
            this.btnCancel.Text = StringTable.StringLookup.pIFxCpRCA9(27832);
            this.btnCancel.UseVisualStyleBackColor = true;
            this.btnCancel.Click += this.CancelClick;
            this.AutoScaleBaseSize = new Size(6, 14);
            this.ClientSize = new Size(300, 100);
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.btnOk);
            this.Controls.Add(this.txtInput);
            this.Controls.Add(this.lblPrompt);
            this.FormBorderStyle = FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = StringTable.StringLookup.pIFxCpRCA9(27842);
            this.Text = StringTable.StringLookup.pIFxCpRCA9(27862);
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        /// <summary>
        /// Only the text box raises this handler, so the keys work while it has focus; the return
        /// after the Enter branch keeps the Escape check from running.
        /// </summary>
        private void TextBoxKeyDown(object e, KeyEventArgs i)
        {
            if (i.KeyCode == Keys.Return)
            {
                this.OkClick(e, i);
                return;
            }
            if (i.KeyCode == Keys.Escape)
            {
                this.CancelClick(e, i);
            }
        }

        private void OkClick(object e, EventArgs i)
        {
            this.DialogResult = DialogResult.OK;
            this.Close();
        }

        /// <summary>
        /// DialogResult is not set here, and closing a modal form this way leaves it as Cancel, so
        /// ShowInputBox returns an empty string through its result check.
        /// </summary>
        private void CancelClick(object e, EventArgs i)
        {
            this.txtInput.Text = string.Empty;
            this.Close();
        }

        /// <summary>
        /// Every string argument is trimmed, so none may be null. A whitespace-only value such as "
        /// " trims to empty and leaves the designer default in place. Pressing OK with an empty box
        /// also returns an empty string, the same value a cancel returns.
        /// </summary>
        public static string ShowInputBox(int Left, int Top, string Title, string Prompt, string DefaultResponse)
        {
            InputBox1 inputBox = new InputBox1();
            if (Title.Trim() != string.Empty)
            {
                inputBox.Text = Title;
            }
            if (Prompt.Trim() != string.Empty)
            {
                inputBox.lblPrompt.Text = Prompt;
            }
            if (DefaultResponse.Trim() != string.Empty)
            {
                inputBox.txtInput.Text = DefaultResponse;
            }
            // Manual placement must be set so the given Left and Top are kept when the form is
            // shown rather than replaced by the default placement.
            inputBox.StartPosition = FormStartPosition.Manual;
            inputBox.Left = Left;
            inputBox.Top = Top;
            if (inputBox.ShowDialog() != DialogResult.OK)
            {
                return string.Empty;
            }
            return inputBox.txtInput.Text;
        }

        /// <summary>
        /// Follows the same steps as the coordinate overload, but leaves the window position to the
        /// given start position.
        /// </summary>
        public static string ShowInputBox(FormStartPosition Position, string Title, string Prompt, string DefaultResponse)
        {
            InputBox1 inputBox = new InputBox1();
            inputBox.StartPosition = Position;
            if (Title.Trim() != string.Empty)
            {
                inputBox.Text = Title;
            }
            if (Prompt.Trim() != string.Empty)
            {
                inputBox.lblPrompt.Text = Prompt;
            }
            if (DefaultResponse.Trim() != string.Empty)
            {
                inputBox.txtInput.Text = DefaultResponse;
            }
            if (inputBox.ShowDialog() != DialogResult.OK)
            {
                return string.Empty;
            }
            return inputBox.txtInput.Text;
        }

        /// <summary>
        /// The shorter overloads pass empty strings for missing values, which the blank checks
        /// skip, and centre the dialog on the screen.
        /// </summary>
        public static string ShowInputBox()
        {
            return InputBox1.ShowInputBox(FormStartPosition.CenterScreen, string.Empty, string.Empty, string.Empty);
        }

        public static string ShowInputBox(string Title)
        {
            return InputBox1.ShowInputBox(FormStartPosition.CenterScreen, Title, string.Empty, string.Empty);
        }

        public static string ShowInputBox(string Title, string Prompt)
        {
            return InputBox1.ShowInputBox(FormStartPosition.CenterScreen, Title, Prompt, string.Empty);
        }

        public static string ShowInputBox(string Title, string Prompt, string DefaultResponse)
        {
            return InputBox1.ShowInputBox(FormStartPosition.CenterScreen, Title, Prompt, DefaultResponse);
        }
    }
}
