using Publics;
using System.Collections;
using System.ComponentModel;
using System.Runtime.CompilerServices;
using System.Windows.Forms;
namespace DataTables
{
	public partial class SimpleCompute : Form
	{
		[MethodImpl(MethodImplOptions.NoInlining)]
		protected override void Dispose(bool disposing)
		{
			// Dispose the components only on an explicit Dispose call, not from the finalizer,
			// when other managed objects may already be finalized. The field has no initializer,
			// so it stays null unless something assigns it.
			if (disposing && this.components != null)
			{
				this.components.Dispose();
			}
			// This runs in every case, so the base form still releases its own resources when
			// components is null or disposing is false.
			base.Dispose(disposing);
		}

		/// <summary>
		/// Owned by this form and disposed with it in Dispose.
		/// </summary>
		private IContainer components;

		internal CheckBox checkBox1;

		internal ComboBox comboBox1;

		internal ComboBox comboBox2;

		internal CheckBox checkBox2;

		internal ComboBox comboBox3;

		internal Label label1;

		internal Label label2;

		internal TextBox textBox1;

		internal Button button1;

		internal Label label3;

		internal Label label4;

		internal CheckBox checkBox3;

		private TabControl tabControl1;

		private TabPage tabPage1;

		private TabPage tabPage2;

		internal TextBox textBox2;

		internal TextBox textBox3;

		internal TextBox textBox4;

		internal TextBox textBox5;

		internal ComboBox comboBox4;

		internal ComboBox comboBox5;

		internal Label label5;

		internal Label label6;

		internal Label label7;

		internal Label label8;

		internal Label label9;

		internal Label label10;

		internal Label label11;

		internal ComboBox comboBox6;

		private TabPage tabPage3;

		internal Label label12;

		internal Label label13;

		internal ComboBox comboBox7;

		internal TextBox textBox6;

		internal Button button2;

		internal Label label14;

		internal TextBox textBox7;

		internal TextBox textBox8;

		internal Label label15;

		internal Label label16;

		internal TextBox textBox9;

		internal TextBox textBox10;

		internal Label label17;

		internal Label label18;

		internal TextBox textBox11;

		internal TextBox textBox12;

		internal Label label19;

		private TabPage tabPage4;

		internal ComboBox comboBox8;

		internal Label label20;

		internal ComboBox comboBox9;

		internal ComboBox comboBox10;

		internal ComboBox comboBox11;

		internal Label label21;

		internal Label label22;

		internal Label label23;

		internal Label label24;

		internal Button button3;

		internal ComboBox comboBox12;

		internal TextBox textBox13;

		internal Label label25;

		internal CheckBox checkBox4;

		internal Label label26;

		internal Button button4;

		internal TextBox textBox14;

		public MingXiBiao mxb;

		private Methods methods;

		private bool initialized;

		private DataGridView dataGridView;

		private Hashtable table;
	}
}
