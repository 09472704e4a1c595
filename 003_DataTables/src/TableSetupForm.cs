/*
 * A Windows Forms settings dialog that works directly on two grids handed to it by the caller: one
 * shown in the detail view and one in the summary view. Several checkboxes switch the same column
 * on or off in both grids at once. Two combo boxes together choose a value that is looked up
 * through MS.huoqumaogucanshu and written into textBox1. Edits made through settings controls,
 * comboBox3 and the tongYongBiao1 grid all set the shared isChanged flag. The constructor has to
 * finish before any handler runs, because the handlers depend on MS, both grids and the controls
 * it sets up.
 */
using Publics;
using System;
using System.ComponentModel;
using System.Windows.Forms;
using System.Web.Script.Serialization;

namespace DataTables
{
    public partial class TableSetupForm : Form
    {
        public MingXiBiao mingxibiao; //明细表实例
        public string xiangmu;
        public string lbmc;

        private DataGridView dgv1;
        private DataGridView dgv2;
        /// <summary>
        /// Set to true by setting_Changed, comboBox3_Leave and tongYongBiao1_CellValueChanged.
        /// Nothing in this class sets it back to false, so once any edit happens it stays true for
        /// the life of the form.
        /// </summary>
        private bool isChanged = false;
        TextBox[] ZD = null;
        JavaScriptSerializer JsonO = new JavaScriptSerializer();//JSON转换实例
        private Methods MS;
        private bool stateFlag = false;
        private IContainer components = null;

        private Label label1;
        private Label label2;
        private Label label3;
        private Label label4;
        private Label label5;
        private Label label6;
        private Label label7;
        private Label label8;
        private CheckBox checkBox1;
        private CheckBox checkBox2;
        private TextBox textBox1;
        private ComboBox comboBox1;
        private ComboBox comboBox2;
        private ComboBox comboBox3;
        private ComboBox comboBox4;
        private CheckBox checkBox3;
        private ComboBox comboBox5;
        private CheckBox checkBox4;
        private TabControl tabControl1;
        private TabPage tabPage1;
        private TabPage tabPage2;
        private Label label9;
        private TextBox textBox2;
        private TextBox textBox3;
        private TextBox textBox4;
        private TextBox textBox5;
        private CheckBox checkBox5;
        private CheckBox checkBox6;
        private TextBox textBox6;
        private TextBox textBox7;
        private CheckBox checkBox7;
        private CheckBox checkBox8;
        private ComboBox comboBox6;
        private Label label10;
        private TextBox textBox8;
        private Label label11;
        private CheckBox checkBox9;
        private GroupBox groupBox1;
        private GroupBox groupBox2;
        private TextBox textBox9;
        private TabPage tabPage3;
        private Label label12;
        private Label label13;
        private Label label14;
        private Label label15;
        private TextBox textBox10;
        private TextBox textBox11;
        private TextBox textBox12;
        private TextBox textBox13;
        private Label label16;
        private TextBox textBox14;
        private CheckBox checkBox10;
        private CheckBox checkBox11;
        private CheckBox checkBox12;
        private TextBox textBox15;
        private Label label17;
        private GroupBox groupBox3;
        private GroupBox groupBox4;
        private Label label18;
        private TextBox textBox16;
        private TextBox textBox17;
        private Label label19;
        private Label label20;
        private TextBox textBox18;
        private TextBox textBox19;
        private Label label21;
        private Label label22;
        private TextBox textBox20;
        private TextBox textBox21;
        private Label label23;
        private Label label24;
        private TextBox textBox22;
        private TextBox textBox23;
        private Label label25;
        private TextBox textBox24;
        private Label label26;
        private Label label27;
        private TextBox textBox25;
        private Button button1;
        private Button button2;
        private CheckBox checkBox13;
        private CheckBox checkBox14;
        private CheckBox checkBox15;
        private Label label28;
        private TextBox textBox26;
        private CheckBox checkBox16;
        private CheckBox checkBox17;
        private Button button3;
        private TextBox textBox27;
        private Label label29;
        private Button button4;
        private ProgressBar progressBar1;
        private TextBox textBox28;
        private Label label30;
        private ComboBox comboBox7;
        private Label label31;
        private TongYongBiao tongYongBiao1;
        private TabPage tabPage4;
        private CheckBox checkBox18;
        private CheckBox checkBox19;
        private CheckBox checkBox20;
        private CheckBox checkBox21;
        private CheckBox checkBox22;
        private Label label32;
        private Label label33;
        private Label label34;
        private TextBox textBox29;
        private TextBox textBox30;
        private TextBox textBox31;
        private Label label35;
        private CheckBox checkBox23;
        private CheckBox checkBox24;
        private TextBox textBox32;
        private GroupBox groupBox5;
        private GroupBox groupBox6;
        private CheckBox checkBox25;
        private GroupBox groupBox7;
        private ComboBox comboBox8;
        private Label label36;
        private Button button5;
        private CheckBox checkBox26;
        private CheckBox checkBox27;
        private TextBox textBox33;
        private Label label37;
        private Button button6;
        private CheckBox checkBox28;
        private TextBox textBox34;
        private Label label38;
        private TextBox textBox35;
        private Label label39;
        private CheckBox checkBox29;
        private CheckBox checkBox30;
        private Button button7;
        internal Button button8;
        internal Button button9;
        internal Button button10;
        private Label label40;
        private CheckBox checkBox31;
        private TextBox textBox36;
        private CheckBox checkBox32;
        private Button button11;
        private CheckBox checkBox33;

        /// <summary>
        /// MS and both grid references are assigned before InitializeComponent, so any handler that
        /// fires while the controls are being created can already use them. The lines that touch
        /// JsonO, tongYongBiao1 and tabPage4 must come after InitializeComponent, because
        /// tongYongBiao1 and tabPage4 are created there.
        /// </summary>
        public TableSetupForm(DataGridView dgv,DataGridView dgv_hz)
        {
            MS = new Methods();
            dgv1 = dgv;
            dgv2 = dgv_hz;
            InitializeComponent();
            // Lifts the JsonO's default length limit so large JSON payloads do not throw
            // during serialization or deserialization.
            JsonO.MaxJsonLength = int.MaxValue;
            tongYongBiao1.number = false;
            // The handler is attached here in code rather than in the designer, so it only fires
            // for cell edits made after construction finishes.
            tongYongBiao1.CellValueChanged += new DataGridViewCellEventHandler(tongYongBiao1_CellValueChanged);
            // Setting Parent to null takes the page out of tabControl1, so its tab is not shown.
            // The TabPage object and its controls still exist and can be shown again by giving the
            // page a parent.
            tabPage4.Parent = null;
        }

        /// <summary>
        /// The lookup uses the current text of both comboBox2 and comboBox1. Because
        /// comboBox2_SelectedValueChanged does the same lookup, textBox1 always reflects the latest
        /// pair, whichever box changed last.
        /// </summary>
        private void comboBox1_SelectedValueChanged(object sender, EventArgs e)
        {
            // The check only applies to the box that just changed; the other box may still be
            // empty when its text is passed to the lookup.
            if (comboBox1.Text != "")
            {
                textBox1.Text = MS.huoqumaogucanshu(Publics.GlobalSetup.tjbb, comboBox2.Text, comboBox1.Text); //定额价差
            }
        }

        /// <summary>
        /// Mirrors comboBox1_SelectedValueChanged with the same argument order (tjbb, comboBox2,
        /// comboBox1), so both handlers give the same result for the same pair.
        /// </summary>
        private void comboBox2_SelectedValueChanged(object sender, EventArgs e)
        {
            if (comboBox2.Text != "")
            {
                textBox1.Text = MS.huoqumaogucanshu(Publics.GlobalSetup.tjbb, comboBox2.Text, comboBox1.Text); //定额价差
            }
        }

        /// <summary>
        /// The same Checked state goes to the same-named column in both grids, so the detail and
        /// summary views stay in step. Both grids need a column with that name, or setting Visible
        /// fails.
        /// </summary>
        private void checkBox3_CheckedChanged(object sender, EventArgs e)
        {
            dgv1.Columns[""].Visible = checkBox3.Checked;
            dgv2.Columns[""].Visible = checkBox3.Checked;
        }

        /// <summary>
        /// Same pattern as checkBox3: one checkbox drives the visibility of the matching column in
        /// both dgv1 and dgv2.
        /// </summary>
        private void checkBox5_CheckedChanged(object sender, EventArgs e)
        {
            dgv1.Columns[""].Visible = checkBox5.Checked;
            dgv2.Columns[""].Visible = checkBox5.Checked;
        }

        /// <summary>
        /// Same pattern as checkBox3: one checkbox drives the visibility of the matching column in
        /// both dgv1 and dgv2.
        /// </summary>
        private void checkBox6_CheckedChanged(object sender, EventArgs e)
        {
            dgv1.Columns[""].Visible = checkBox6.Checked;
            dgv2.Columns[""].Visible = checkBox6.Checked;
        }

        /// <summary>
        /// Same pattern as checkBox3: one checkbox drives the visibility of the matching column in
        /// both dgv1 and dgv2.
        /// </summary>
        private void checkBox11_CheckedChanged(object sender, EventArgs e)
        {
            dgv1.Columns[""].Visible = checkBox11.Checked;
            dgv2.Columns[""].Visible = checkBox11.Checked;
        }

        /// <summary>
        /// This handler runs when focus leaves comboBox3 and may rewrite its text depending on
        /// comboBox4. If comboBox3 holds more than one character, it can be cut down to its first
        /// character.
        /// </summary>
        private void comboBox3_Leave(object sender, EventArgs e)
        {
            if (comboBox4.Text == "" || comboBox4.Text == "")
            {
                comboBox6.Text = "";
                if (comboBox4.Text == "" && comboBox3.Text.Length > 1)
                {
                    comboBox3.Text = comboBox3.Text.Substring(0, 1);
                }
                if (comboBox4.Text == "" && comboBox3.Text.Length == 1)
                {
                    comboBox3.Text = comboBox3.Text + "";
                }
            }
            else if (comboBox4.Text == "" && comboBox3.Text.Length == 1)
            {
                if (comboBox3.Text != "")
                {
                    comboBox3.Text = comboBox3.Text + "";
                }
            }
            // This line is outside every branch, so leaving comboBox3 marks the settings as
            // changed even when its text was not rewritten.
            isChanged = true;
        }

        /// <summary>
        /// A shared handler that many settings controls can subscribe to. It only records that
        /// something changed and does not apply the change itself.
        /// </summary>
        private void setting_Changed(object sender, EventArgs e)
        {
            isChanged = true;
        }

        /// <summary>
        /// Subscribed in the constructor. Any cell edit in tongYongBiao1 counts as a settings
        /// change, regardless of which row or column was edited.
        /// </summary>
        private void tongYongBiao1_CellValueChanged(object sender, DataGridViewCellEventArgs e)
        {
            isChanged = true;
        }
    }
}
