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
    /// right button.
    /// </summary>
    class Tried : IDisposable
    {
        public Host Host;
        public ETemlate Panel;
        public SnowDraw Draw { get { return Host.Draw; } }

        public Tried()
        {
            Directory.CreateDirectory(Path.Combine(Application.StartupPath, "ConF"));
            Host = new Host(typeof(Host).Assembly);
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

        ToolBase Tool { get { return (ToolBase)Field(Draw, "tool"); } }
        bool Running { get { Thread t = (Thread)Field(Draw, "Command_Thread"); return t != null && t.IsAlive; } }

        System.Drawing.Point At(string xy)
        {
            double[] v = xy.Split(',').Select(double.Parse).ToArray();
            return Draw.FormPoint(new Point3d(v[0], v[1], 0));
        }

        public void Run(string cmd, params string[] answers)
        {
            Draw.Command(cmd);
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

        public T[] All<T>() where T : Entity
        {
            return Draw.ToList().OfType<T>().ToArray();
        }

        public void Dispose()
        {
            Host.Dispose();
        }
    }
}
