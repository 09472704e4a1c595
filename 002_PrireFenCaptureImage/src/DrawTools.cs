/*
 * Declares the data and controls the capture form draws with: the tool and grip enums, the records
 * for one drawing and its text, the ordered list of drawings, and two tool strips.
 * DrawToolsControl reduces its tool buttons to one chosen DrawStyle and forwards its command
 * buttons as events. ColorSelector holds the colour and font size read when drawing. The form
 * reads DrawStyle, SelectedColor and FontSize from these strips and stores each finished shape as
 * an OperateObject in an OperateManager.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;

namespace PrireFen.CaptureImage {
    /// <summary>
    /// None means no tool is chosen. DrawToolType has no such value, because a stored drawing
    /// always has a real shape.
    /// </summary>
    internal enum DrawStyle { None, Rectangle, Ellipse, Arrow, Text, Line }

    internal enum DrawToolType { Rectangle, Ellipse, Arrow, Text, Line }

    /// <summary>
    /// Where the toolbar stands beside the selection.
    /// </summary>
    internal enum DrawToolsDockStyle { None, Top, Bottom, BottomUp }

    /// <summary>
    /// The grip (or the inside, Move) of the selection under the mouse.
    /// </summary>
    internal enum RectPanCornerDirect { None, TopLeft, TopRight, BottomLeft, BottomRight, TopMid, BottomMid, MidLeft, MidRight, Move }

    internal class CaptureImageToolColorTable {
        public Color BackColorNormal { get; } = Color.Red;
        public Color BorderColor { get; } = Color.Red;
        public Color BackColorPressed { get; } = Color.Red;
    }

    /// <summary>
    /// Renderer of the context menu.
    /// </summary>
    internal class ToolStripRendererEx : ToolStripProfessionalRenderer {
    }

    /// <summary>
    /// Text and Font can change after creation, so a text drawing can follow its text box as the
    /// user types; the area stays fixed.
    /// </summary>
    internal class TextSubItem {
        public TextSubItem(string text, Font font, Rectangle rectangle) {
            Text = text;
            Font = font;
            Rectangle = rectangle;
        }
        public string Text { get; set; }
        public Font Font { get; set; }
        public Rectangle Rectangle { get; }
    }

    /// <summary>
    /// Data holds whatever DrawOperation expects for Type. The object is kept as given, so a
    /// TextSubItem inside it can still change later.
    /// </summary>
    internal class OperateObject {
        public OperateObject(DrawToolType type, Color color, object data) {
            Type = type;
            Color = color;
            Data = data;
        }
        public DrawToolType Type { get; }
        public Color Color { get; }
        public object Data { get; }
    }

    /// <summary>
    /// The drawings made on the selection, in order; undo removes the last.
    /// </summary>
    internal class OperateManager : List<OperateObject> {
        /// <summary>
        /// New drawings are appended at the end, so undo, which removes the last entry, takes back
        /// the newest one.
        /// </summary>
        public void AddOperation(DrawToolType type, Color color, object data) {
            Add(new OperateObject(type, color, data));
        }
    }

    /// <summary>
    /// The toolbar under (or over) the selection: the drawing tools, then undo, copy, cancel and finish.
    /// </summary>
    internal class DrawToolsControl : ToolStrip {
        public event EventHandler FinishClick;
        public event EventHandler CancelClick;
        public event EventHandler CopyClick;
        public event EventHandler UndoClick;
        /// <summary>Raised when a drawing tool is chosen or dropped, before drawing with it.</summary>
        public event EventHandler BeforeDrawChanged;

        public DrawToolsControl() {
            this.Dock = System.Windows.Forms.DockStyle.None;
            this.GripStyle = ToolStripGripStyle.Hidden;
            AddTool("矩形", DrawStyle.Rectangle);
            AddTool("椭圆", DrawStyle.Ellipse);
            AddTool("箭头", DrawStyle.Arrow);
            AddTool("文字", DrawStyle.Text);
            AddTool("画笔", DrawStyle.Line);
            this.Items.Add(new ToolStripSeparator());
            this.Items.Add("撤销", null, (s, e) => UndoClick?.Invoke(this, e));
            this.Items.Add("复制", null, (s, e) => CopyClick?.Invoke(this, e));
            this.Items.Add("取消", null, (s, e) => CancelClick?.Invoke(this, e));
            this.Items.Add("完成", null, (s, e) => FinishClick?.Invoke(this, e));
        }

        public DrawToolsDockStyle DockStyle { get; set; }

        public DrawStyle DrawStyle { get; private set; }

        private void AddTool(string text, DrawStyle style) {
            ToolStripButton button = new ToolStripButton(text);
            // A tool button toggles: clicking the chosen tool again drops it. With Arrow chosen,
            // clicking Arrow makes choose false and DrawStyle None; clicking Ellipse unchecks
            // Arrow and checks Ellipse.
            button.Click += (s, e) => {
                bool choose = this.DrawStyle != style;
                // Reset unchecks every button first, so at most one tool stays checked.
                Reset();
                button.Checked = choose;
                this.DrawStyle = choose ? style : DrawStyle.None;
                // The event fires after DrawStyle is updated, so handlers read the new tool.
                BeforeDrawChanged?.Invoke(this, e);
            };
            this.Items.Add(button);
        }

        public void Reset() {
            this.DrawStyle = DrawStyle.None;
            foreach (ToolStripItem item in this.Items) {
                if (item is ToolStripButton button) {
                    button.Checked = false;
                }
            }
        }
    }

    /// <summary>
    /// The colour and font size of the drawings.
    /// </summary>
    internal class ColorSelector : ToolStrip {
        private static readonly Color[] Colors = { Color.Red, Color.Blue, Color.Green, Color.Yellow, Color.Black, Color.White };
        private readonly ToolStripComboBox fontSizes = new ToolStripComboBox();

        public event EventHandler ColorChanged;

        public ColorSelector() {
            this.Dock = DockStyle.None;
            this.GripStyle = ToolStripGripStyle.Hidden;
            foreach (Color color in Colors) {
                ToolStripButton button = new ToolStripButton("■");
                button.ForeColor = color;
                // Each button's handler captures its own colour, because a foreach variable is
                // fresh on every pass.
                button.Click += (s, e) => {
                    this.SelectedColor = color;
                    ColorChanged?.Invoke(this, e);
                };
                this.Items.Add(button);
            }
            this.fontSizes.DropDownStyle = ComboBoxStyle.DropDownList;
            // The sizes are stored as boxed floats, which FontSize casts back directly.
            this.fontSizes.Items.AddRange(new object[] { 9f, 12f, 16f, 24f });
            this.Items.Add(this.fontSizes);
            Reset();
        }

        public Color SelectedColor { get; private set; }

        public float FontSize => (float)this.fontSizes.SelectedItem;

        public void Reset() {
            // The defaults are red and the second size, 12.
            this.SelectedColor = Colors[0];
            this.fontSizes.SelectedIndex = 1;
        }
    }
}
