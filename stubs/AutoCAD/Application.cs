// Stand-in of AutoCAD's Autodesk.AutoCAD.ApplicationServices and Autodesk.AutoCAD.Windows: one
// document over the in-memory database, application / document events, system variables, modal
// dialogs, and PaletteSet as a plain form with one tab per palette.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;

namespace Autodesk.AutoCAD.ApplicationServices
{
    public class DocumentLockModeChangedEventArgs : EventArgs
    {
        public string GlobalCommandName { get; }
        public Document Document { get; }
        internal bool Vetoed;
        internal DocumentLockModeChangedEventArgs(Document d, string command) { Document = d; GlobalCommandName = command; }
        public void Veto() => Vetoed = true;
    }
    public delegate void DocumentLockModeChangedEventHandler(object sender, DocumentLockModeChangedEventArgs e);

    public class BeginDoubleClickEventArgs : EventArgs
    {
        public Geometry.Point3d Location { get; }
        internal BeginDoubleClickEventArgs(Geometry.Point3d p) { Location = p; }
    }
    public delegate void BeginDoubleClickEventHandler(object sender, BeginDoubleClickEventArgs e);

    /// <summary>
    /// LockDocument hands this out without locking anything, and Dispose does nothing; in AutoCAD
    /// the lock holds the document for the caller until it is disposed.
    /// </summary>
    public class DocumentLock : IDisposable { public void Dispose() { } }

    public class Document
    {
        public Database Database { get; }
        public Editor Editor { get; }
        public string Name { get; set; } = "Drawing1.dwg";
        /// <summary>The COM document, as the .NET API hands it out (late bound).</summary>
        public object AcadDocument { get; }
        internal Document(Database db) { Database = db; Editor = new Editor(this); AcadDocument = new Interop.AcadDocument(this); }
        public DocumentLock LockDocument() => new DocumentLock();
        /// <summary>Queues text for the command line; it runs when the current command ends (at once when none runs).</summary>
        public void SendStringToExecute(string command, bool activate, bool wrapUpInactiveDoc, bool echoCommand) => Host.Send(command);
    }

    public class DocumentCollection
    {
        public Document MdiActiveDocument { get; internal set; }
        /// <summary>
        /// The stub holds one document at most, so Count is 0 or 1, while AutoCAD's collection
        /// holds every open drawing.
        /// </summary>
        public int Count => MdiActiveDocument == null ? 0 : 1;
        public event DocumentLockModeChangedEventHandler DocumentLockModeChanged;
        /// <summary>Raised as a command locks the document; true when a handler vetoed the command.</summary>
        internal bool LockFor(string command)
        {
            var e = new DocumentLockModeChangedEventArgs(MdiActiveDocument, command);
            DocumentLockModeChanged?.Invoke(this, e);
            return e.Vetoed;
        }
    }

    public static class Application
    {
        static readonly Dictionary<string, object> sysvars = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase)
        { ["PLINEWID"] = 0.0, ["CLAYER"] = "0", ["AREA"] = 0.0, ["OSMODE"] = 0, ["CMDECHO"] = 1, ["PICKFIRST"] = 1 };
        public static DocumentCollection DocumentManager { get; } = new DocumentCollection();
        public static event EventHandler BeginQuit;
        public static event BeginDoubleClickEventHandler BeginDoubleClick;
        public static Windows.Window MainWindow { get; } = new Windows.Window();
        /// <summary>The COM application, as the .NET API hands it out (late bound).</summary>
        public static object AcadApplication { get; } = new Interop.AcadApplication();
        /// <summary>
        /// Names outside the six listed, apart from a CLAYER read from the database, give null
        /// here, and SetSystemVariable stores any name unchecked, whereas AutoCAD rejects a system
        /// variable name it does not know.
        /// </summary>
        public static object GetSystemVariable(string name) => name.Equals("CLAYER", StringComparison.OrdinalIgnoreCase) && DocumentManager.MdiActiveDocument != null
            ? ((LayerTableRecord)DocumentManager.MdiActiveDocument.Database.Clayer.GetObject(OpenMode.ForRead)).Name
            : sysvars.TryGetValue(name, out var v) ? v : null;
        public static void SetSystemVariable(string name, object value)
        {
            if (name.Equals("CLAYER", StringComparison.OrdinalIgnoreCase))
            {
                var db = DocumentManager.MdiActiveDocument.Database;
                db.Clayer = db.Table<LayerTable>(db.LayerTableId)[(string)value];
            }
            sysvars[name] = value;
        }
        public static DialogResult ShowModalDialog(Form form) => form.ShowDialog();
        public static DialogResult ShowModalDialog(IWin32Window owner, Form form) => form.ShowDialog(owner);
        public static void ShowModelessDialog(Form form) => form.Show();
        /// <summary>
        /// The message only goes to the host's log; AutoCAD shows it in a message box.
        /// </summary>
        public static void ShowAlertDialog(string message) => Host.Log("alert: " + message);
        internal static void Quit() => BeginQuit?.Invoke(null, EventArgs.Empty);
        internal static void DoubleClick(Geometry.Point3d p) => BeginDoubleClick?.Invoke(null, new BeginDoubleClickEventArgs(p));
    }
}

namespace Autodesk.AutoCAD.Windows
{
    public class Window
    {
        /// <summary>
        /// Always IntPtr.Zero here, whereas AutoCAD gives the handle of its main application
        /// window.
        /// </summary>
        public IntPtr Handle => IntPtr.Zero;
    }

    [Flags] public enum PaletteSetStyles { NameEditable = 1, ShowPropertiesMenu = 2, ShowAutoHideButton = 4, ShowCloseButton = 8, Snappable = 32, ShowTabForSingle = 64, UsePaletteNameAsTitleForSingle = 128 }
    [Flags] public enum DockSides { None = 0, Left = 0x1000, Right = 0x2000, Top = 0x4000, Bottom = 0x8000 }

    public class PaletteSetSizeEventArgs : EventArgs
    {
        public double Width { get; }
        public double Height { get; }
        internal PaletteSetSizeEventArgs(Size s) { Width = s.Width; Height = s.Height; }
    }
    public delegate void PaletteSetSizeEventHandler(object sender, PaletteSetSizeEventArgs e);

    public class Palette
    {
        public string Name { get; }
        public PaletteSet PaletteSet { get; }
        internal Palette(string name, PaletteSet set) { Name = name; PaletteSet = set; }
    }

    /// <summary>A palette set shown as a plain tool window holding one tab per palette.</summary>
    public class PaletteSet
    {
        internal readonly Form Form;
        readonly TabControl tabs = new TabControl { Dock = System.Windows.Forms.DockStyle.Fill };
        public PaletteSet(string name)
        {
            Form = new Form { Text = name, FormBorderStyle = FormBorderStyle.SizableToolWindow, StartPosition = FormStartPosition.Manual, ShowInTaskbar = false };
            Form.Controls.Add(tabs);
            Form.FormClosing += (s, e) => { if (e.CloseReason == CloseReason.UserClosing) { e.Cancel = true; Form.Hide(); } };
            Form.SizeChanged += (s, e) => SizeChanged?.Invoke(this, new PaletteSetSizeEventArgs(Form.Size));
        }
        public string Name { get => Form.Text; set => Form.Text = value; }
        public PaletteSetStyles Style { get; set; }
        public DockSides Dock { get; set; }
        /// <summary>Showing the set shows each of its palettes once (so each loads), then the first.</summary>
        public bool Visible
        {
            get => Form.Visible;
            set
            {
                if (!value) { Form.Hide(); return; }
                Form.Show();
                for (int i = tabs.TabPages.Count - 1; i >= 0; i--) tabs.SelectedIndex = i;
            }
        }
        public Size Size { get => Form.Size; set => Form.Size = value; }
        public Size MinimumSize { get => Form.MinimumSize; set => Form.MinimumSize = value; }
        public Point Location { get => Form.Location; set => Form.Location = value; }
        public int Count => tabs.TabPages.Count;
        public event PaletteSetSizeEventHandler SizeChanged;
        public Palette Add(string name, Control control)
        {
            var page = new TabPage(name);
            control.Dock = System.Windows.Forms.DockStyle.Fill;
            page.Controls.Add(control);
            tabs.TabPages.Add(page);
            if (Form.Visible) { tabs.SelectedTab = page; tabs.SelectedIndex = 0; }
            return new Palette(name, this);
        }
        /// <summary>The palette controls, for the host and tests.</summary>
        public Control this[int i] => tabs.TabPages[i].Controls[0];
    }
}
