using System;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using Snow;

namespace Template.Tests
{
    /// <summary>
    /// The host as Program.Main builds it, with the panel taken out before the window is shown:
    /// the panel's Load holds the licence check, and tests begin behind it. A registered command
    /// runs on its own thread, as the panel's buttons start it, and the answers feed its prompts
    /// in turn: "x,y" a point, "box x1,y1 x2,y2" a selection box, "pick x,y" one pick, "end" the
    /// right button. Message boxes (a MainForm's wininet check shows one as it is built) are
    /// answered OK from a timer and their texts kept in Shown.
    /// </summary>
    class Tried : IDisposable
    {
        public Host Host;
        public ETemlate Panel;
        public SnowDraw Draw;
        public readonly System.Collections.Generic.List<string> Shown = new System.Collections.Generic.List<string>();
        System.Windows.Forms.Timer boxes = new System.Windows.Forms.Timer { Interval = 50 };

        public Tried()
        {
            boxes.Tick += delegate
            {
                foreach (Form f in Application.OpenForms.Cast<Form>().Where(f => f.Modal && f.GetType().Name == "MessageBoxForm").ToArray())
                {
                    Shown.Add((string)f.GetType().GetField("msgbox_text", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(f));
                    f.DialogResult = DialogResult.OK;
                }
            };
            boxes.Start();
            Directory.CreateDirectory(Path.Combine(Application.StartupPath, "ConF"));
            Host = new Host(typeof(Host).Assembly);
            Draw = Host.Draw;
            Panel = (ETemlate)Host.Panel;
            Host.Controls.Remove(Panel);
            Host.Show();
            Pump(() => Draw.IsHandleCreated, 500);
            Draw.ShowAll();
        }

        public static void Pump(Func<bool> until, int ms)
        {
            DateTime end = DateTime.Now.AddMilliseconds(ms);
            do
            {
                Application.DoEvents();
                if (until()) return;
                Thread.Sleep(5);
            } while (DateTime.Now < end);
        }

        static object Field(object o, string name)
        {
            return typeof(SnowDraw).GetField(name, BindingFlags.NonPublic | BindingFlags.Instance).GetValue(o);
        }

        /// <summary>Shows all, then waits until the visible list is refilled with every shown entity.</summary>
        public void ShowAllAndWait()
        {
            Draw.ShowAll();
            Pump(() => Field(Draw, "SetShowEntityS_Thread") == null && ((System.Collections.Generic.List<Entity>)Field(Draw, "ShowEntityS")).Count == Draw.ToList().Count(e => !e.Visible), 2000);
        }

        ToolBase Tool { get { return (ToolBase)Field(Draw, "tool"); } }
        bool Running { get { Thread t = (Thread)Field(Draw, "Command_Thread"); return t != null && t.IsAlive; } }

        System.Drawing.Point At(string xy)
        {
            double[] v = xy.Split(',').Select(double.Parse).ToArray();
            return Draw.FormPoint(new Point3d(v[0], v[1], 0));
        }

        /// <summary>Runs cmd (null: the command a menu item has started) with these answers.</summary>
        public void Run(string cmd, params string[] answers)
        {
            if (cmd != null) Draw.Command(cmd);
            foreach (string a in answers)
            {
                Pump(() => Tool is ResultTool || !Running, 5000);
                if (!Running) throw new InvalidOperationException(cmd + " ended before " + a);
                string[] w = a.Split(' ');
                if (w[0] == "end") Tool.RMouseDown(new System.Drawing.Point());
                else if (w[0] == "pick") Tool.LMouseDown(At(w[1]));
                else if (w[0] == "box")
                {
                    Tool.LMouseDown(At(w[1]));
                    Tool.MouseMove(At(w[2]));
                    Tool.LMouseDown(At(w[2]));
                }
                else Tool.InputString(a);
            }
            Pump(() => !Running, 5000);
            if (Running) throw new InvalidOperationException(cmd + " still waits");
        }

        /// <summary>Answers the next modal form that fill accepts, from a timer tick of its loop.</summary>
        public static void Answer(Func<Form, bool> fill)
        {
            System.Windows.Forms.Timer timer = new System.Windows.Forms.Timer { Interval = 50 };
            timer.Tick += (s, e) =>
            {
                Form f = Application.OpenForms.Cast<Form>().FirstOrDefault(x => x.Modal && fill(x));
                if (f == null) return;
                timer.Dispose();
                f.DialogResult = DialogResult.OK;
            };
            timer.Start();
        }

        public void Line(string layer, double x1, double y1, double x2, double y2)
        {
            Draw.AddEntity(new DbLine(new Point3d(x1, y1, 0), new Point3d(x2, y2, 0)) { Layer = layer });
        }

        /// <summary>A closed outline of lines on a layer, through the given x,y pairs.</summary>
        public void Lines(string layer, params double[] xy)
        {
            for (int i = 0; i < xy.Length; i += 2)
                Line(layer, xy[i], xy[i + 1], xy[(i + 2) % xy.Length], xy[(i + 3) % xy.Length]);
        }

        public void Text(string text, double x, double y)
        {
            Draw.AddEntity(new DbText(new Point3d(x, y, 0), text, 300, TextAlign.BottomLeft, 0, 1));
        }

        /// <summary>A left click of the canvas's own mouse handlers, outside any command.</summary>
        public void Click(double x, double y)
        {
            System.Drawing.Point p = At(x + "," + y);
            foreach (string n in new[] { "OnMouseMove", "OnMouseDown", "OnMouseUp" })
                typeof(Control).GetMethod(n, BindingFlags.NonPublic | BindingFlags.Instance).Invoke(Draw,
                    new object[] { new MouseEventArgs(n == "OnMouseMove" ? MouseButtons.None : MouseButtons.Left, 1, p.X, p.Y, 0) });
        }

        /// <summary>A 400x400 column, a 4 m beam of 300 into its face and a 4.4 x 3 m slab.</summary>
        public void Layout()
        {
            Run("MB_SBZhuD_Fun", "0,0", "400,0", "400,400", "0,400", "end", "end");
            Run("MB_SBLiangD_Fun", "end", "400,50", "4400,50", "4400,350", "400,350", "end", "end");
            Run("MB_SBBanD_Fun", "0,0", "4400,0", "4400,3000", "0,3000", "end", "end");
            Run("MB_SBCalc_Fun", "box -100,-100 5000,3100", "end");
        }

        /// <summary>Whether the canvas's rendered pixel at a world point is other than black.</summary>
        public bool Lit(double x, double y)
        {
            System.Drawing.Point p = Draw.FormPoint(new Point3d(x, y, 0));
            using (var b = (System.Drawing.Bitmap)typeof(SnowDraw).GetMethod("Render", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(Draw, null))
                return b.GetPixel(p.X, p.Y).ToArgb() != System.Drawing.Color.Black.ToArgb();
        }

        public T[] All<T>() where T : Entity
        {
            return Draw.ToList().OfType<T>().ToArray();
        }

        public void Dispose()
        {
            boxes.Dispose();
            Host.Dispose();
        }
    }
}
