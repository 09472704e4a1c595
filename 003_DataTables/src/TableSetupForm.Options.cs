/*
 * Handles option events on the table setup form. Picking a category switches the card-design
 * button on or off and refills the txtLpbj item list. Two buttons open modal dialogs. Leaving the
 * coefficient and size boxes parses their text with regular expressions; the coefficients go into
 * the static TableSetup fields that other code shares. Two check boxes are kept mutually
 * exclusive. A right click on the info label branches on the length of Publics.EssInfo.sh.
 */
using Publics;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Text.RegularExpressions;
using System.Web.UI.WebControls;
using System.Windows;
using System.Windows.Forms;
using Application = System.Windows.Forms.Application;
using Button = System.Windows.Forms.Button;
using CheckBox = System.Windows.Forms.CheckBox;
using CheckedListBox = System.Windows.Forms.CheckedListBox;
using ComboBox = System.Windows.Forms.ComboBox;
using DataGrid = System.Windows.Forms.DataGrid;
using DataGridView = System.Windows.Forms.DataGridView;
using DataGridViewCell = System.Windows.Forms.DataGridViewCell;
using DataGridViewCellCollection = System.Windows.Forms.DataGridViewCellCollection;
using DataGridViewColumn = System.Windows.Forms.DataGridViewColumn;
using DataGridViewRow = System.Windows.Forms.DataGridViewRow;
using DataGridViewTextBoxCell = System.Windows.Forms.DataGridViewTextBoxCell;
using DataGridViewTextBoxColumn = System.Windows.Forms.DataGridViewTextBoxColumn;
using DragEventArgs = System.Windows.Forms.DragEventArgs;
using DragEventHandler = System.Windows.Forms.DragEventHandler;
using Label = System.Windows.Forms.Label;
using ListBox = System.Windows.Forms.ListBox;
using MessageBox = System.Windows.Forms.MessageBox;
using MouseEventArgs = System.Windows.Forms.MouseEventArgs;
using Panel = System.Windows.Forms.Panel;
using RadioButton = System.Windows.Forms.RadioButton;
using TextBox = System.Windows.Forms.TextBox;

namespace DataTables
{
    public partial class TableSetupForm : System.Windows.Forms.Form
    {
        [MethodImpl(MethodImplOptions.NoInlining)]
        private void CategoryComboBox_SelectedIndexChanged(object sender, EventArgs e)
        {
            // The category text is checked against two strings. Either match enables card design
            // and offers six items; any other text disables it and offers two. Clearing first
            // stops the items piling up when the category is changed again and again.
            if (this.txtLpys.Text == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(46744) || this.txtLpys.Text == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(46754))
            {
                this.designCardButton.Enabled = true;
                this.txtLpbj.Items.Clear();
                this.txtLpbj.Items.Add(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(46766));
                this.txtLpbj.Items.Add(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(46774));
                this.txtLpbj.Items.Add(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(46788));
                this.txtLpbj.Items.Add(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(46802));
                this.txtLpbj.Items.Add(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(46816));
                this.txtLpbj.Items.Add(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(46830));
            }
            else
            {
                this.designCardButton.Enabled = false;
                this.txtLpbj.Items.Clear();
                this.txtLpbj.Items.Add(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(46844));
                this.txtLpbj.Items.Add(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(46852));
            }
        }
        [MethodImpl(MethodImplOptions.NoInlining)]
        private void DesignCardButton_Click(object sender, EventArgs e)
        {
            DesignCardForm designCardForm = new DesignCardForm();
            // ShowDialog is modal, so this handler returns only after the user closes the
            // designer.
            designCardForm.ShowDialog();
        }
        [MethodImpl(MethodImplOptions.NoInlining)]
        private void ProcessingPriceButton_Click(object sender, EventArgs e)
        {
            JiaGongDanJia jiaGongDanJia = new JiaGongDanJia();
            // Opens the processing-price dialog modally, the same way as the card designer.
            jiaGongDanJia.ShowDialog();
        }
        [MethodImpl(MethodImplOptions.NoInlining)]
        private void CoefficientsTextBox_Leave(object sender, EventArgs e)
        {
            // Text of six characters or fewer is ignored and the earlier coefficients stay in
            // TableSetup. For example, a five-character entry changes nothing.
            if (this.coefficientsTextBox.TextLength <= 6)
            {
                return;
            }
            List<float> list = new List<float>();
            Regex regex = new Regex(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(46866));
            Match match = regex.Match(this.coefficientsTextBox.Text);
            while (match.Success)
            {
                // Convert.ToSingle parses with the current culture and throws FormatException on a
                // match it cannot read as a number.
                list.Add(Convert.ToSingle(match.Value));
                match = match.NextMatch();
            }
            // Only exactly four matches update the shared coefficients, in match order. Three or
            // five matches leave all four values as they were, so old and new values are never
            // mixed.
            if (list.Count == 4)
            {
                TableSetup.Yslxs1 = list[0];
                TableSetup.Yslxs2 = list[1];
                TableSetup.Yslxs3 = list[2];
                TableSetup.Yslxs4 = list[3];
            }
        }
        [MethodImpl(MethodImplOptions.NoInlining)]
        private void SizesTextBox_Leave(object sender, EventArgs e)
        {
            // Empty or one-character text is left as typed.
            if (this.txtEwmnr.TextLength <= 1)
            {
                return;
            }
            List<string> list = new List<string>();
            Regex regex = new Regex(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(46892));
            Match match = regex.Match(this.txtEwmnr.Text);
            while (match.Success)
            {
                list.Add(match.Value);
                match = match.NextMatch();
            }
            // Rewrites the box as the matched pieces joined by a separator. Text with no matches
            // becomes an empty string, because joining an empty list gives "".
            this.txtEwmnr.Text = string.Join(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(46932), list);
        }
        [MethodImpl(MethodImplOptions.NoInlining)]
        private void FirstOptionCheckBox_CheckedChanged(object sender, EventArgs e)
        {
            if (this.chkTjstsl.Checked)
            {
                // Any CheckedChanged this raises on the other box finds it unchecked, so that
                // handler does nothing and the pair cannot loop.
                this.chkTjtthst.Checked = false;
            }
        }
        [MethodImpl(MethodImplOptions.NoInlining)]
        private void SecondOptionCheckBox_CheckedChanged(object sender, EventArgs e)
        {
            if (this.chkTjtthst.Checked)
            {
                // Mirror of the first box's handler: checking this box clears the other.
                this.chkTjstsl.Checked = false;
            }
        }
        [MethodImpl(MethodImplOptions.NoInlining)]
        private void InfoLabel_MouseClick(object sender, MouseEventArgs e)
        {
            // Left and middle clicks are ignored.
            if (e.Button != System.Windows.Forms.MouseButtons.Right)
            {
                return;
            }
            // The length picks the branch. Under 15 calls LoadInfo. Over 15 with IsConnected true
            // calls the service. A length of exactly 15 does nothing.
            if (Publics.EssInfo.sh.Length < 15)
            {
                LoadInfo(this.MS);
            }
            else if (Publics.EssInfo.sh.Length > 15 && IsConnected())
            {
                int num = CallServiceJmsxf(Publics.EssInfo.ser, Publics.EssInfo.sh);
                // Only a positive service result replaces the text of IAxjlGxGbN; zero or a
                // negative result leaves it unchanged.
                if (num > 0)
                {
                    this.IAxjlGxGbN.Text = wSsD5xEn5Q5uW1kJTk0();
                }
            }
        }
    }
}
