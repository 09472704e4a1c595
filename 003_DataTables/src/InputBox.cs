/*
 * Shows a small modal dialog that asks the user for one line of text and returns it. The static
 * ShowInputBox overloads all build a fresh form, fill in any non-blank title, prompt and default
 * text, show it modally and read the text box once it closes. OK, or Enter in the text box,
 * returns the typed text. Cancel, Escape or closing the window returns an empty string.
 */
namespace DataTables
{
	using System;
	using System.Windows.Forms;
	using System.Drawing;

	public class InputBox : Form
	{
		private Label promptLabel;

		private TextBox inputTextBox;

		private Button okButton;

		private Button cancelButton;

		private System.ComponentModel.Container components = null;

		public InputBox()
		{
			InitializeComponent();
			// Keeps the dialog above other windows while it waits for input.
			TopMost = true;
		}

		protected override void Dispose(bool disposing)
		{
			if (disposing)
			{
				if (components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose(disposing);
		}

		private void InitializeComponent()
		{
			promptLabel = new Label();
			inputTextBox = new TextBox();
			okButton = new Button();
			cancelButton = new Button();
			SuspendLayout();
			promptLabel.BackColor = SystemColors.ButtonFace;
			promptLabel.FlatStyle = FlatStyle.System;
			promptLabel.Font = new System.Drawing.Font("Microsoft Sans Serif", 9f, FontStyle.Regular, GraphicsUnit.Point, 134);
			promptLabel.ForeColor = Color.Gray;
			promptLabel.Location = new System.Drawing.Point(20, 12);
			promptLabel.Name = "promptLabel";
			promptLabel.Size = new System.Drawing.Size(250, 49);
			promptLabel.TabIndex = 1;
			promptLabel.Text = "";
			promptLabel.TextAlign = ContentAlignment.MiddleLeft;
			inputTextBox.Location = new System.Drawing.Point(20, 35);
			inputTextBox.Name = "inputTextBox";
			inputTextBox.Size = new System.Drawing.Size(260, 21);
			inputTextBox.TabIndex = 2;
			inputTextBox.KeyDown += new KeyEventHandler(InputTextBox_KeyDown);
			okButton.Location = new System.Drawing.Point(60, 65);
			okButton.Name = "okButton";
			okButton.Size = new System.Drawing.Size(70, 23);
			okButton.TabIndex = 3;
			okButton.Text = "OK";
			okButton.UseVisualStyleBackColor = true;
			okButton.Click += new System.EventHandler(OkButton_Click);
			cancelButton.Location = new System.Drawing.Point(170, 65);
			cancelButton.Name = "cancelButton";
			cancelButton.Size = new System.Drawing.Size(70, 23);
			cancelButton.TabIndex = 4;
			cancelButton.Text = "Cancel";
			cancelButton.UseVisualStyleBackColor = true;
			cancelButton.Click += new System.EventHandler(CancelButton_Click);
			AutoScaleBaseSize = new System.Drawing.Size(6, 14);
			ClientSize = new System.Drawing.Size(300, 100);
			Controls.Add(cancelButton);
			Controls.Add(okButton);
			Controls.Add(inputTextBox);
			Controls.Add(promptLabel);
			FormBorderStyle = FormBorderStyle.FixedDialog;
			MaximizeBox = false;
			MinimizeBox = false;
			Name = "InputBox";
			Text = "Edit this annotation";
			ResumeLayout(false);
			PerformLayout();
		}

		private void InputTextBox_KeyDown(object sender, KeyEventArgs e)
		{
			// Enter and Escape call the button handlers directly, so the keyboard gives the same
			// result as clicking OK or Cancel.
			if (e.KeyCode == Keys.Return)
			{
				OkButton_Click(sender, e);
			}
			else if (e.KeyCode == Keys.Escape)
			{
				CancelButton_Click(sender, e);
			}
		}

		private void OkButton_Click(object sender, EventArgs e)
		{
			// ShowDialog reports OK only when it is set here, and only then is the text read back.
			DialogResult = DialogResult.OK;
			Close();
		}

		private void CancelButton_Click(object sender, EventArgs e)
		{
			// DialogResult is not set here, so closing makes ShowDialog return Cancel and the
			// caller gets an empty string.
			inputTextBox.Text = string.Empty;
			Close();
		}

		public static string ShowInputBox(int Left, int Top, string Title, string Prompt, string DefaultResponse)
		{
			InputBox box = new InputBox();
			// A blank or whitespace-only value keeps the default caption, label or text. Every
			// argument is trimmed, so a null argument throws.
			if (Title.Trim() != string.Empty)
			{
				box.Text = Title;
			}
			if (Prompt.Trim() != string.Empty)
			{
				box.promptLabel.Text = Prompt;
			}
			if (DefaultResponse.Trim() != string.Empty)
			{
				box.inputTextBox.Text = DefaultResponse;
			}
			// Manual placement is needed, or the form would ignore Left and Top.
			box.StartPosition = FormStartPosition.Manual;
			box.Left = Left;
			box.Top = Top;
			if (box.ShowDialog() != DialogResult.OK)
			{
				return string.Empty;
			}
			return box.inputTextBox.Text;
		}

		public static string ShowInputBox(System.Windows.Forms.FormStartPosition Position, string Title, string Prompt, string DefaultResponse)
		{
			InputBox box = new InputBox();
			box.StartPosition = Position;
			if (Title.Trim() != string.Empty)
			{
				box.Text = Title;
			}
			if (Prompt.Trim() != string.Empty)
			{
				box.promptLabel.Text = Prompt;
			}
			if (DefaultResponse.Trim() != string.Empty)
			{
				box.inputTextBox.Text = DefaultResponse;
			}
			if (box.ShowDialog() != DialogResult.OK)
			{
				return string.Empty;
			}
			return box.inputTextBox.Text;
		}

		public static string ShowInputBox()
		{
			// Centres the dialog and passes empty strings, which keeps the default caption and an
			// empty prompt and text box.
			return ShowInputBox(System.Windows.Forms.FormStartPosition.CenterScreen, string.Empty, string.Empty, string.Empty);
		}

		public static string ShowInputBox(string Title)
		{
			return ShowInputBox(System.Windows.Forms.FormStartPosition.CenterScreen, Title, string.Empty, string.Empty);
		}

		public static string ShowInputBox(string Title, string Prompt)
		{
			return ShowInputBox(System.Windows.Forms.FormStartPosition.CenterScreen, Title, Prompt, string.Empty);
		}

		public static string ShowInputBox(string Title, string Prompt, string DefaultResponse)
		{
			return ShowInputBox(System.Windows.Forms.FormStartPosition.CenterScreen, Title, Prompt, DefaultResponse);
		}
	}
}
