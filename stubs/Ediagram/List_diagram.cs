// Stand-in of the outside rebar-shape diagram library (Ediagram.List_diagram) that 003_DataTables
// calls. A small working replacement: a bar shape is a name (shuoming), a list of segment lengths
// (Cdu), a list of joint marks (Jtou) and the lengths' font size; it is stored as UTF-8 text
// "name|BGName|l1;l2;…|j1;j2;…|size" in a byte array and drawn as a bent polyline with each length
// written beside its segment in that size; the picture grows with the size beyond 9 pt.
// Files of the original library can't be read by it.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Text;
using System.Windows.Forms;

namespace Ediagram
{
    public class List_diagram
    {
        static int unitId, unitType; static bool unitStyle;

        public string shuoming = "";
        public object BGName = "";
        public List<string> Cdu = new List<string>();
        public List<string> Jtou = new List<string>();
        public double Scale = 1d;
        float bili = 1f, fontSize = 9f;

        public List_diagram() { }

        public List_diagram(object data)
        {
            string text = data is byte[] b ? Encoding.UTF8.GetString(b) : data as string ?? (data is List_diagram d ? Encoding.UTF8.GetString(ExWrite(d)) : "");
            string[] parts = text.Split('|');
            shuoming = parts[0];
            if (parts.Length > 1) BGName = parts[1];
            if (parts.Length > 2 && parts[2] != "") Cdu.AddRange(parts[2].Split(';'));
            if (parts.Length > 3 && parts[3] != "") Jtou.AddRange(parts[3].Split(';'));
            if (parts.Length > 4) fontSize = float.Parse(parts[4], System.Globalization.CultureInfo.InvariantCulture);
        }

        public int diaHeight => (int)Math.Ceiling(((Cdu.Count > 1 ? 40 : 20) * Scale + (fontSize - 9f) * 1.5f) * bili);
        public int textHeight => (int)Math.Ceiling(fontSize * 1.5f * bili);

        public static List_diagram ExRead(object data) => data as List_diagram ?? new List_diagram(data is DBNull ? null : data);
        public static object Deserialize(object data) => ExRead(data);
        public static byte[] ExWrite(List_diagram d) =>
            Encoding.UTF8.GetBytes(d.shuoming + "|" + d.BGName + "|" + string.Join(";", d.Cdu) + "|" + string.Join(";", d.Jtou) + "|" + d.fontSize.ToString(System.Globalization.CultureInfo.InvariantCulture));

        public static string[] GetAllCdu(object data) => ExRead(data).Cdu.ToArray();
        public static List<string> GetAllJtou(object data) => new List<string>(ExRead(data).Jtou);

        /// <summary>Replaces the lengths and hands back the value in the form it came in.</summary>
        public static object SetAllCdu(object data, string[] values)
        {
            List_diagram d = ExRead(data);
            d.Cdu = new List<string>(values);
            return data is List_diagram ? d : (object)ExWrite(d);
        }

        /// <summary>Reads lengths typed as "l1+l2+…" (or separated by ';' or ',') into the diagram.</summary>
        public static object ImportData(object data, string text)
        {
            List_diagram d = ExRead(data);
            d.Cdu = new List<string>(text.Split(new[] { '+', ';', ',' }, StringSplitOptions.RemoveEmptyEntries));
            return ExWrite(d);
        }

        /// <summary>A simple (straight) bar: one segment, no joints.</summary>
        public static bool IsJianyi(object data) { List_diagram d = ExRead(data); return d.Cdu.Count <= 1 && d.Jtou.Count == 0; }

        public static void SetDanwei(int id, int type, bool style) { unitId = id; unitType = type; unitStyle = style; }

        public void ChangeBili(double scale) { bili = (float)scale; }
        public void ChangeFontSize(bool enlarge, float step) { fontSize = Math.Max(1f, fontSize + (enlarge ? step : -step) / 8f); }

        /// <summary>The parameters a formula name stands for: {name, shape name, rows}.</summary>
        public object GetListBoxObjectss(string name) => new[] { name, shuoming, Cdu.Count.ToString() };

        /// <summary>The same parameters, by name.</summary>
        public object this[string name] => GetListBoxObjectss(name);

        PointF[] Points(int x, int y)
        {
            var pts = new List<PointF> { new PointF(x + 10, y + 10) };
            float step = 60f * bili * (float)Scale;
            for (int i = 0; i < Cdu.Count; i++)
            {
                PointF p = pts[pts.Count - 1];
                pts.Add(i % 2 == 0 ? new PointF(p.X + step, p.Y) : new PointF(p.X, p.Y + (diaHeight - 20) ));
            }
            return pts.ToArray();
        }

        int HitText(int x, int y, int px, int py)
        {
            PointF[] pts = Points(x, y);
            for (int i = 0; i + 1 < pts.Length; i++)
                if (new RectangleF(Math.Min(pts[i].X, pts[i + 1].X) - 4, Math.Min(pts[i].Y, pts[i + 1].Y) - textHeight, Math.Abs(pts[i + 1].X - pts[i].X) + 8, Math.Abs(pts[i + 1].Y - pts[i].Y) + textHeight + 4).Contains(px, py))
                    return i;
            return -1;
        }

        public void DiagramPaint(Graphics g, int x, int y, bool withText)
        {
            PointF[] pts = Points(x, y);
            using (var pen = new Pen(Color.Black, 2f))
                if (pts.Length > 1) g.DrawLines(pen, pts);
            using (var font = new Font(SystemFonts.DefaultFont.FontFamily, fontSize * bili))
                for (int i = 0; i + 1 < pts.Length; i++)
                    g.DrawString(Cdu[i], font, Brushes.Black, (pts[i].X + pts[i + 1].X) / 2 - 8, (pts[i].Y + pts[i + 1].Y) / 2 - (withText ? textHeight : 0));
        }

        public void LinktoT_diagram(Graphics g, int x, int y, bool withText) => DiagramPaint(g, x, y, withText);

        /// <summary>Puts the text box over the length hit at (px, py); returns its index or -1.</summary>
        public int GoToText(TextBox box, int px, int py, bool flag, string text)
        {
            int i = HitText(0, 0, px, py);
            if (i < 0) return -1;
            box.Text = text ?? Cdu[i];
            box.Tag = i;
            return i;
        }

        /// <summary>Opens the length under the point for editing in the box; 1 when one was hit.</summary>
        public int EditX(TextBox box, int px, int py, bool flag, string mark)
        {
            int i = HitText(0, 0, px, py);
            if (i < 0) return 0;
            box.Text = Cdu[i];
            box.Tag = i;
            box.Location = new Point(px, py);
            box.Visible = true;
            return 1;
        }

        /// <summary>Writes the box's text back as the length it was opened on, or adds it as a new one.</summary>
        public void Add_edit_row(TextBox box, Point at, int x, int y, bool flag)
        {
            if (box.Tag is int i && i < Cdu.Count) Cdu[i] = box.Text;
            else Cdu.Add(box.Text);
        }
    }
}
