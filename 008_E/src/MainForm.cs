/*
 * Builds the main window of a grid-based editor. The constructor loads saved settings from files
 * under the startup folder and wires the grid, file tree and text boxes to one shared setup
 * object. It then reads a four-entry argument set and contacts a web service. ParseArguments fills
 * ProbeArgs, ServiceUrl, SelectedIndex and maxRows. Lian passes the service reply to a plugin task
 * and re-reads the arguments when the task reports 1 or 2. On load, the grid is built only when
 * SelectedIndex has become 0; otherwise the form shows a message and calls ExitApplication.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using DataTables;
using E筋模板.serv;
using Publics;
using CryptoUtilities;

namespace E筋模板
{
    public partial class MainForm : Form
    {
        private EssInfo projectInfo = new EssInfo();
        private MB_Setup setup = new MB_Setup();
        private string templatePath = "";
        private string[] names;
        private string[] headerTexts;
        private string SelectedName = "";
        private EJService Service;
        public Type ContextType;
        private string ServiceUrl = "";
        /// <summary>
        /// Holds four entries, read by index 0 to 3 below. ParseArguments replaces the whole array,
        /// so ReadAll must return at least four entries or the indexing throws.
        /// </summary>
        private string[] ProbeArgs = { "", "", "", "" };
        /// <summary>
        /// Starts at 3, which makes the load handler exit; only ParseArguments can set it to 0.
        /// </summary>
        private int SelectedIndex = 3;
        private int maxRows;
        private IContainer components;
        private ToolStrip toolStrip;
        private ToolStripButton openButton;
        private ToolStripButton newButton;
        private SplitContainer splitContainer;
        private ToolStripButton SaveButton;
        private ToolStripButton extraButton;
        private ToolStripButton deleteButton;
        private ToolStripButton exportButton;
        private ToolStripButton helpButton;
        private Label codeLabel;
        private FilesList.TreeViews fileTree;
        private ImageList iconList;
        private TextBox paramTextBox;
        private TextBox nameTextBox;
        private MoBan template;
        private Label titleLabel;
        private Label pathLabel;
        private Label sizeLabel;
        private Label typeLabel;
        private Label authorLabel;
        private Label dateLabel;
        private ToolStripButton copyButton;
        private ToolStripButton pasteButton;
        private ToolStripButton undoButton;
        private ToolStripSplitButton moreButton;
        private ToolStripMenuItem fileMenuItem;
        private ToolStripMenuItem editMenuItem;
        private ToolStripMenuItem viewMenuItem;
        private ToolStripMenuItem helpMenuItem;
        private Label statusLabel;
        private TextBox inputBox;
        private ToolStripLabel pageLabel;
        private Timer refreshTimer;
        private ToolStripMenuItem settingsMenuItem;

        public MainForm()
        {
            RunStartup2();
            InitializeComponent();
            LoadPluginAssembly();
            // InitializeSetup runs before BindControls because BindControls hands the setup object
            // to the grid and tree; loading it afterwards would leave them holding the default
            // instance.
            InitializeSetup();
            BindControls();
            // Runs last, so the first ParseArguments and Lian calls happen after the controls are
            // bound. Lian gets false here, so a failed connection check does not end the program.
            InitializeService();
        }

        #region UI加载方法

        /// <summary>
        /// 窗口加载完成事件
        /// </summary>
        private void OnTemplateLoad(object sender, EventArgs e)
        {
            // Uses the SelectedIndex left by ParseArguments, either from the constructor or from a
            // successful Lian; with the default of 3 the form shows a message and exits before
            // building the table.
            if (SelectedIndex != 0)
            {
                ShowMessageWithTitle(CryptoHelper.DecodeString(654), CryptoHelper.DecodeString(676));
                ExitApplication(0);
            }
            try
            {
                // ProbeArgs[0] is a comma-separated list; for example "a,b,c" gives three names,
                // which are passed to CreateNewTable along with the ten header texts.
                names = (string[])SplitText(ProbeArgs[0], new char[] { ',' });
                headerTexts = new string[]
                {
                    CryptoHelper.DecodeString(688),
                    CryptoHelper.DecodeString(696),
                    CryptoHelper.DecodeString(708),
                    CryptoHelper.DecodeString(716),
                    CryptoHelper.DecodeString(732),
                    CryptoHelper.DecodeString(752),
                    CryptoHelper.DecodeString(766),
                    CryptoHelper.DecodeString(784),
                    CryptoHelper.DecodeString(798),
                    CryptoHelper.DecodeString(808)
                };
                CreateNewTable(template, names, headerTexts);
                //文件列表初始化
                ReloadTreeView(fileTree);
                // Save starts disabled and the shared save flag starts cleared, so a freshly
                // loaded table is not treated as changed.
                SetItemEnabled(SaveButton, false);
                TableSetup.bool_save = false;
            }
            catch (Exception ex)
            {
                // Any failure while building the table or the tree is shown to the user and ends
                // the program.
                ShowMessage(GetErrorMessage(ex));
                ExitApplication(0);
            }
        }

        private void InitializeService()
        {
            ParseArguments();
            Lian(false);
        }

        private void InitializeSetup()
        {
            // The loaded object replaces the setup only when it is non-null; otherwise the
            // MB_Setup from the field initializer is kept.
            object loaded = LoadTableSetup(setup, JoinTwoStrings(GetStartupFolder(), CryptoHelper.DecodeString(860)));
            if (loaded != null)
            {
                setup = (MB_Setup)loaded;
            }
            LoadEssentialInfo(JoinTwoStrings(GetStartupFolder(), CryptoHelper.DecodeString(896)));
        }

        private void BindControls()
        {
            // The template folder under the startup folder is created when it is absent.
            templatePath = (string)JoinTwoStrings(GetStartupFolder(), CryptoHelper.DecodeString(932));
            if (!FolderExists(templatePath))
            {
                CreateFolder(templatePath);
            }
            ApplyFontScale();
            template.textBox_ldbh = nameTextBox;
            template.textBox_xtcs = paramTextBox;
            template.textBox_bqh = inputBox;
            // The grid and the tree receive the same setup instance and the same parameter text
            // box, so settings changed through one are seen by the other.
            template.m_setup = setup;
            ((E_dgv)template).number = false;
            fileTree.m_setup = setup;
            fileTree.TemplateGrid = template;
            SetTreeImageList(fileTree, iconList);
            fileTree.label_lbmc = codeLabel;
            fileTree.textBox_xtcs = paramTextBox;
            fileTree.save = SaveButton;
            // Edit-end and mouse-down events from the grid go to this form's handlers.
            AddCellEndEditHandler(template, new DataGridViewCellEventHandler(OnGridCellClick));
            AddCellMouseDownHandler(template, new DataGridViewCellMouseEventHandler(OnGridCellMouseDown));
            SetControlCaption(this, CryptoHelper.DecodeString(946));
        }

        private void ApplyFontScale()
        {
            Version version = (Version)GetOsVersionInfo(GetOsVersion());
            string osName = "";
            // Only three major.minor pairs (5.1, 6.0, 6.1) assign a name; any other version keeps
            // the initial value.
            if (GetMajorVersion(version) == 5 && GetMinorVersion(version) == 1)
            {
                osName = CryptoHelper.DecodeString(966);
            }
            else if (GetMajorVersion(version) == 6 && GetMinorVersion(version) == 0)
            {
                osName = CryptoHelper.DecodeString(982);
            }
            else if (GetMajorVersion(version) == 6 && GetMinorVersion(version) == 1)
            {
                osName = CryptoHelper.DecodeString(1004);
            }

            // Scaling continues only when the name matches one of two decoded values; otherwise
            // the method returns and MB_Setup.xtxsbl stays unchanged.
            if (!IsSameText(osName, CryptoHelper.DecodeString(1018)) && !IsSameText(osName, CryptoHelper.DecodeString(1032)))
            {
                return;
            }

            Graphics graphics = (Graphics)CreateDrawingSurface(this);
            float dpiX = GetDpiX(graphics);
            // Each factor is the DPI divided by 96: 120 gives 1.25, 144 gives 1.5 and 192 gives 2.
            // Any other DPI, including 96, keeps the existing static value, which all MB_Setup
            // instances share.
            if (dpiX == 120f)
            {
                MB_Setup.xtxsbl = 1.25f;
            }
            else if (dpiX == 144f)
            {
                MB_Setup.xtxsbl = 1.5f;
            }
            else if (dpiX == 192f)
            {
                MB_Setup.xtxsbl = 2f;
            }
        }
        #endregion

        #region PUB
        /// <summary>
        /// Returns true only when the connection check passes, the service call succeeds and the
        /// plugin task reports 1 or 2; every other path returns false. With force set, a failed
        /// connection check also shows a message and calls ExitApplication.
        /// </summary>
        public bool Lian(bool force)
        {
            bool flag = false;
            try
            {
                if (!CheckConnection())
                {
                    if (force)
                    {
                        ShowMessage(CryptoHelper.DecodeString(842));
                        ExitApplication(0);
                    }
                }
                else
                {
                    // The service and its credential header are built once and reused, and are
                    // rebuilt only when the service or its header is missing. The user name and
                    // password come from two default-settings entries passed through
                    // DecompressText.
                    if (Service == null || GetServiceHeader(Service) == null)
                    {
                        Service = new EJService();
                        EHeader header = new EHeader();
                        SetHeaderUserName(header, DecompressText(GetSettingsEntry(GetDefaultSettings())));
                        SetHeaderPassword(header, DecompressText(GetSettingsAlternate(GetDefaultSettings())));
                        SetServiceHeader(Service, header);
                    }

                    // The reply needs at least two entries; a shorter array throws inside the try,
                    // which shows the message and returns false.
                    string[] result = (string[])InvokeServiceCall(Service, ServiceUrl);
                    // The plugin task receives the current SelectedIndex, ProbeArgs[2] and the
                    // first two reply entries.
                    int ok = RunPluginTask((string)JoinValues(SelectedIndex), ProbeArgs[2], result[0], result[1]);
                    if (ok == 1 || ok == 2)
                    {
                        // Re-reading the arguments after the plugin task picks up the current
                        // ProbeArgs, ServiceUrl, SelectedIndex and maxRows.
                        ParseArguments();
                        flag = true;
                    }
                }
            }
            catch (Exception ex)
            {
                ShowMessage(GetErrorMessage(ex));
            }
            return flag;
        }
        #endregion

        public void ParseArguments()
        {
            // When IsReady is false nothing changes, so the field defaults stay, including
            // SelectedIndex 3.
            if (!IsReady())
            {
                return;
            }

            ProbeArgs = ReadAll();
            ServiceUrl = GetPluginName();
            // The two checks run in order and the second one wins. A match on ProbeArgs[1] sets 0,
            // but if ProbeArgs[2] differs from its expected value, SelectedIndex goes back to 3.
            // When neither check fires, the previous value is kept.
            if (IsSameText(ProbeArgs[1], CryptoHelper.DecodeString(820)))
            {
                SelectedIndex = 0;
            }
            if (IsDifferentText(ProbeArgs[2], CryptoHelper.DecodeString(826)))
            {
                SelectedIndex = 3;
            }
            // TryParse sets maxRows to 0 when ProbeArgs[3] is not a whole number.
            int.TryParse(ProbeArgs[3], out maxRows);
        }
    }
}
