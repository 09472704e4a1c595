/*
 * Hosts a plug-in assembly. The constructor registers every Entity type in the assembly with the
 * canvas, turns the first SnowAttribute-marked Control type into a right-docked panel, and calls
 * that type's LoadingEvent methods with the host. Command is installed as SnowAttribute.Command
 * before any of this, so the panel can reach the canvas, menu and values while loading. The file
 * menu runs through Save, SaveFile and OpenFile, which store the Values dictionary ahead of the
 * entity data in one SnowFile. SetTitle keeps FileName and the caption in step.
 */
using System;
using System.Collections.Generic;
using System.Reflection;
using System.Windows.Forms;
using Snow;

namespace Template
{
    /// <summary>
    /// The host window the plug-in is docked in: a menu strip (file, settings, drawing), a
    /// SnowDraw canvas, an entity property grid and the assembly's [SnowAttribute] control. It
    /// answers the commands the plug-in asks of its host through SnowAttribute.Command, keeps the
    /// document values (addValue/GetValue) with the drawing and shows "name [path]" as title.
    /// </summary>
    public class Host : Form
    {
        public MenuStrip menuStrip = new MenuStrip();
        public SnowDraw Draw = new SnowDraw();
        public Control Panel;
        public Dictionary<string, string> Values = new Dictionary<string, string>();
        public string FileName = "";
        string name = "";

        public Host(Assembly plugin)
        {
            // Set first so that LoadingEvent methods called later in this constructor can already
            // call back into the host.
            SnowAttribute.Command = Command;
            ToolStripMenuItem file = new ToolStripMenuItem("文件");
            file.DropDownItems.Add("新建", null, (s, e) => NewFile());
            file.DropDownItems.Add("打开", null, (s, e) => Open());
            file.DropDownItems.Add("保存", null, (s, e) => Save(false));
            file.DropDownItems.Add("另存为", null, (s, e) => Save(true));
            file.DropDownItems.Add(new ToolStripSeparator());
            file.DropDownItems.Add("退出", null, (s, e) => Close());
            ToolStripMenuItem set = new ToolStripMenuItem("设置");
            set.DropDownItems.Add("鼠标选项", null, (s, e) => new MouseOptions().ShowDialog(this));
            ToolStripMenuItem draw = new ToolStripMenuItem("绘图");
            string[] cmds = { "直线", "line", "多段线", "polyline", "矩形", "drawrectangle", "移动", "moveentity",
                "复制", "copyentity", "旋转", "rotateentity", "删除", "deleteentity" };
            // cmds holds pairs of menu caption and canvas command, hence the step of 2.
            for (int i = 0; i < cmds.Length; i += 2)
            {
                // A fresh local on each pass, so each lambda captures its own command rather than
                // a shared loop variable.
                string cmd = cmds[i + 1];
                draw.DropDownItems.Add(cmds[i], null, (s, e) => Draw.Command(cmd));
            }
            menuStrip.Items.AddRange(new ToolStripItem[] { file, set, draw });
            MainMenuStrip = menuStrip;

            Draw.Dock = DockStyle.Fill;
            SnowDraw.propertyGrid = new PropertyGrid { Dock = DockStyle.Left, Width = 200 };
            // Later-added controls dock first, so the menu (added last) takes the top, then the
            // panel the right and the grid the left, and the canvas fills what remains.
            Controls.Add(Draw);
            Controls.Add(SnowDraw.propertyGrid);
            foreach (Type t in plugin.GetTypes())
            {
                // Registration comes before the panel check, so entity types are registered even
                // after the panel has been found.
                if (typeof(Entity).IsAssignableFrom(t)) Draw.RegisterType(t);
                SnowAttribute at = (SnowAttribute)Attribute.GetCustomAttribute(t, typeof(SnowAttribute));
                // Only the first attributed Control type becomes the panel; later ones are skipped
                // because Panel is already set.
                if (at == null || Panel != null || !typeof(Control).IsAssignableFrom(t)) continue;
                name = at.ControlName;
                Panel = (Control)Activator.CreateInstance(t);
                Panel.Dock = DockStyle.Right;
                Controls.Add(Panel);
                // Finds static or instance methods of any visibility; each is invoked with the
                // host as its single argument, so it must take exactly one parameter that accepts
                // a Host.
                foreach (MethodInfo m in t.GetMethods(BindingFlags.Instance | BindingFlags.Static | BindingFlags.Public | BindingFlags.NonPublic))
                    if (m.IsDefined(typeof(LoadingEvent), false)) m.Invoke(m.IsStatic ? null : Panel, new object[] { this });
            }
            Controls.Add(menuStrip);
            Width = 1200;
            Height = 800;
            SetTitle("");
        }

        /// <summary>The host side of SnowAttribute.Command.</summary>
        public object Command(string cmd, params object[] args)
        {
            switch (cmd)
            {
                case "GetSnowDraw": return Draw;
                case "MenuStrip": return menuStrip;
                // args[0] is the key and args[1] the value; an existing key is overwritten.
                case "addValue": Values[(string)args[0]] = (string)args[1]; return null;
                case "GetValue":
                    string v;
                    // A missing key gives null, the same as an unknown command.
                    return Values.TryGetValue((string)args[0], out v) ? v : null;
                case "savefile": Save(false); return null;
                case "AddForm":
                    Form f = (Form)args[0];
                    // Shows the form modeless and owned by the host, or brings it to the front if
                    // it is already visible.
                    if (f.Visible) f.Activate(); else f.Show(this);
                    return null;
            }
            return null;
        }

        void SetTitle(string path)
        {
            FileName = path;
            Text = name + " [" + path + "]";
        }

        void NewFile()
        {
            // Clears the entities, the canvas record and the document values, so nothing carries
            // over into the next drawing.
            Draw.RemoveAll(null);
            Draw.ClearRecord();
            Values.Clear();
            SetTitle("");
        }

        void Open()
        {
            OpenFileDialog d = new OpenFileDialog { Filter = "图纸 (*.egc)|*.egc|所有文件 (*.*)|*.*" };
            if (d.ShowDialog(this) == DialogResult.OK) OpenFile(d.FileName);
        }

        void Save(bool saveAs)
        {
            // With no file name yet, a plain Save behaves like Save As.
            if (saveAs || FileName == "")
            {
                SaveFileDialog d = new SaveFileDialog { Filter = "图纸 (*.egc)|*.egc", FileName = FileName };
                // Cancelling leaves FileName unchanged and writes nothing.
                if (d.ShowDialog(this) != DialogResult.OK) return;
                FileName = d.FileName;
            }
            SaveFile(FileName);
        }

        /// <summary>Reads a drawing: the document values, then the entities.</summary>
        public void OpenFile(string path)
        {
            SnowFile f = SnowFile.OpenFile(path);
            // Clearing before reading keeps the previous drawing's values and entities from mixing
            // in; it also blanks the title, which SetTitle(path) restores at the end.
            NewFile();
            // Reads the layout SaveFile writes: a count, then key and value text pairs, then the
            // entity data. C# evaluates the indexer argument before the right side, so the key is
            // read first.
            for (int n = f.ReadInt32(); n > 0; n--)
                Values[f.ReadText()] = f.ReadText();
            Draw.ReadFile(f);
            f.Close();
            SetTitle(path);
        }

        public void SaveFile(string path)
        {
            SnowFile f = new SnowFile();
            // The count goes first so the reader knows how many pairs follow before the entity
            // data.
            f.WriteInt32(Values.Count);
            foreach (var kv in Values)
            {
                f.WriteText(kv.Key);
                f.WriteText(kv.Value);
            }
            Draw.WriteFile(f);
            f.SaveFile(path);
            f.Close();
            SetTitle(path);
        }

        /// <summary>The settings menu's mouse options: pick box and cross-hair size.</summary>
        class MouseOptions : TxtDialog
        {
            TextBox pick, cross;

            public MouseOptions() : base("鼠标选项")
            {
                // The boxes start from the current static values.
                pick = AddRow("拾取框", SnowDraw.SELEBOX + "");
                cross = AddRow("十字光标", SnowDraw.CROSSBOX + "");
            }

            protected override void OnFormClosed(FormClosedEventArgs e)
            {
                base.OnFormClosed(e);
                int v;
                // On Cancel both sizes stay as they were.
                if (DialogResult != DialogResult.OK) return;
                if (int.TryParse(pick.Text, out v)) SnowDraw.SELEBOX = v;
                if (int.TryParse(cross.Text, out v)) SnowDraw.CROSSBOX = v;
            }
        }
    }
}
