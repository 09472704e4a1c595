/*
 * Partial form logic that talks to a remote service and to a type loaded by reflection from
 * embedded assembly bytes, and handles closing and grid events. LoadPluginAssembly must run first,
 * because every reflective wrapper reads ContextType and creates a fresh instance per call, so no
 * instance state carries over between calls from this side. UpNews pulls a '|'-separated notice
 * string into EssInfo.InForm. LoadEssInfo and the notice display then both read that string.
 */
using System;
using System.Data;
using System.Reflection;
using System.Windows.Forms;
using CryptoUtilities;
using EBNews;
using Publics;
using E筋模板.serv;

namespace E筋模板
{
    public partial class MainForm : Form
    {
        private void LoadEssInfo()
        {
            // Stops when there is no notice or when it matches the one already recorded in
            // EssInfo.inform.
            if (EssInfo.InForm == "" || EssInfo.InForm == EssInfo.inform)
            {
                return;
            }
            String[] JYB;
            JYB = EssInfo.InForm.Split('|');
            DateTime date;
            // The server time is fetched even when the split yields too few parts to use it.
            date = GetServerTime(EssInfo.ser);
            // Needs at least four parts. For example, "a|b|c" sets nothing here, although UpNews
            // can still show its notice from part 2.
            if (JYB.Length > 3)
            {
                // The format puts milliseconds first, then the year and month, so the encrypted
                // suffix changes from call to call.
                EssInfo.eip = JYB[3] + ":" + EncryptText(date.ToString("fffyyyMM"));
            }
        }

        void HandleIdleEvent(object sender, EventArgs e)
        {
        }
        //关闭时保存路径数据
        private void ConfirmClose(object sender, FormClosingEventArgs e)
        {
            // The prompt appears only if there are unsaved grid edits or the setup flag marks
            // pending changes.
            if (SaveButton.Enabled || DataTables.TableSetup.bool_save)
            {
                DialogResult dr = MessageBox.Show("需保存修改的路径吗？", "提示", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Asterisk);

                if (dr == DialogResult.Cancel)
                {
                    // Cancelling keeps the form open and skips the tree conversion below.
                    e.Cancel = true;
                    return;
                }
                if (dr == DialogResult.Yes)
                {
                    // The splitter position is stored in setup before the save, so it is written
                    // out with the grid.
                    setup.Fgkkd = splitContainer.SplitterDistance;
                    SaveGridTable(template, template, setup.Open_path, "");
                }
            }

            // Runs on both Yes and No, and when there was nothing to save.
            ConvertTreeToDataTable(fileTree, 0);
        }

        public void UpNews(string version)
        {
            // Every exception is swallowed, so any failure ends the method without a message.
            try
            {
                // Credentials for the header come from decompressed settings entries and are
                // attached only when no service or header exists yet.
                if (Service == null || GetServiceHeader(Service) == null)
                {
                    Service = new EJService();
                    EHeader head = new EHeader();
                    SetHeaderUserName(head, DecompressText(GetSettingsEntry(GetDefaultSettings())));
                    SetHeaderPassword(head, DecompressText(GetSettingsAlternate(GetDefaultSettings())));
                    SetServiceHeader(Service, head);
                }
                // Cleared up front so a failed connection leaves no stale notice for the checks
                // below.
                EssInfo.InForm = "";

                if (CheckConnection())
                {
                    string[] it = (string[])InvokeServiceCall(Service, ServiceUrl);

                    // A result of 1 or 2 triggers argument parsing again. Other values are
                    // ignored.
                    int jjj = RunPluginTask(SelectedIndex + "", ProbeArgs[2], it[0], it[1]);
                    if (jjj == 1 || jjj == 2)
                    {
                        ParseArguments();
                    }

                    DataTable calcuScript = (DataTable)GetServiceData(Service);
                    // Only the first row of the returned table is read, so an empty table throws
                    // and ends the method.
                    SelectedName = calcuScript.Rows[0]["CXNRTZ"] + "";
                    EssInfo.InForm = calcuScript.Rows[0]["DAOCHU"] + "";
                }

                String localip = "";
                String innet = "";
                string mac = (string)GetMacAddress();
                LoadEssInfo();
                Methods.GetIPAndAddress(ref localip, ref innet);

                object settings = GetDefaultSettings();
                // A settings counter is incremented and saved before the request, so the server
                // receives the new count.
                SetSettingsNumber(settings, GetSettingsNumber(settings) + 1);
                SaveSettings(GetDefaultSettings());

                int[] result = (int[])SendServiceRequest(Service, ServiceUrl, mac, localip, innet, version, GetSettingsNumber(GetDefaultSettings()));

                // Same rule as LoadEssInfo: no notice, or one already shown, ends here.
                if (EssInfo.InForm == "" || EssInfo.InForm == EssInfo.inform)
                {
                    return;
                }
                string[] parts = EssInfo.InForm.Split('|');
                // Parts 0 and 1 hold the display window and part 2 holds the text, so fewer than
                // three parts means nothing to show.
                if (parts.Length <= 2)
                {
                    return;
                }
                DateTime begin = ParseDateTime(parts[0]);
                DateTime end = ParseDateTime(parts[1]);
                DateTime now = GetServerTime(EssInfo.ser);
                // Both ends are inclusive and are checked against server time, not the local
                // clock.
                if (IsAfterOrEqual(now, begin) && IsBeforeOrEqual(now, end))
                {
                    EJINNew news = new EJINNew(parts[2]);
                    ShowModalDialog(news);
                    // Recording the shown notice stops it from appearing again on later calls.
                    EssInfo.inform = EssInfo.InForm;
                    SaveEssentialInfo(GetStartupFolder() + CryptoHelper.DecodeString(1152));
                }
            }
            catch
            { }
        }
        //打开检测接口
        private void LoadPluginAssembly()
        {
            Assembly assembly = (Assembly)LoadAssemblyFromBytes(GetEmbeddedResource());
            // Sets ContextType, which every reflective wrapper below depends on.
            ContextType = assembly.GetType(CryptoHelper.DecodeString(1188));
        }
        //无网络情况下打开
        public bool IsReady()
        {
            uint i = 0;
            MethodInfo runService = ContextType.GetMethod("LocalDataOpen");
            object steel1 = Activator.CreateInstance(ContextType);

            // The boxed uint must match the target method's parameter type, or Invoke throws.
            object[] para = new object[] { i };
            return (bool)runService.Invoke(steel1, para);
        }
        //窗口标题
        public string GetPluginName()
        {
            MethodInfo runService = ContextType.GetMethod("BookName");
            object steel1 = Activator.CreateInstance(ContextType);
            return (string)runService.Invoke(steel1, null);
        }

        //读取模板数据
        public string[] ReadAll()
        {
            MethodInfo runService = ContextType.GetMethod("ReadAll");
            object steel1 = Activator.CreateInstance(ContextType);
            return (string[])runService.Invoke(steel1, null);
        }

        //更新
        private int RunPluginTask(string mac, String roja, String droip, String dingwei)
        {
            MethodInfo runService = ContextType.GetMethod("Set_Update");
            object steel1 = Activator.CreateInstance(ContextType);
            object[] para = new object[] { mac, roja, droip, dingwei };
            return (int)runService.Invoke(steel1, para);


        }
      
        //获取行号列号高度
        public double[] Set_WH(double[] ds,double W,double H,int n)
        {
            double[] dw = null;
          
            // Only n == 1 delegates to the loaded type. Any other value uses the local clamp.
            if (n == 1)
            {
                object[] para = new object[] { ds, W, H };
                dw = (double[])ContextType.GetMethod("Set_WH").Invoke(Activator.CreateInstance(ContextType), para);
            }
            else
            {
                dw = ClampToBounds(ds, W, H);
            }

            return dw;
        }

        /// <summary>
        /// Modifies ds in place and returns the same array, so ds needs at least four elements. For
        /// example, ds {5,5,50,50} with W=10 and H=0 becomes {10,5,10,50}.
        /// </summary>
        private double[] ClampToBounds(double[] ds, double W, double H)
        {
            ds[0] = Math.Max(W, ds[0]);
            ds[1] = Math.Max(H, ds[1]);
            // A non-positive W or H leaves the upper bound uncapped.
            if (W > 0)
            {
                ds[2] = Math.Min(W, ds[2]);
            }
            if (H > 0)
            {
                ds[3] = Math.Min(H, ds[3]);
            }
            return ds;
        }
        //分配行列指定高度与行宽
        public double Paral(double W)
        {
            double dw = 0;
            object[] para = new object[]{W};
            dw = (double)ContextType.GetMethod("Paral").Invoke(Activator.CreateInstance(ContextType), para);
            return dw;
        }

        private void OnGridCellClick(object sender, DataGridViewCellEventArgs e)
        {
            // Position comes from CurrentCell, not from the event arguments.
            int column = template.CurrentCell.ColumnIndex;
            int rows = template.CurrentCell.RowIndex;
            string name = template.Columns[column].Name;

            // Recomputes the row only for three specific columns, and only when a key cell in that
            // row is non-empty.
            if ((name == CryptoHelper.DecodeString(1292)
                || name == CryptoHelper.DecodeString(1300)
                || name == CryptoHelper.DecodeString(1316))
                && template[CryptoHelper.DecodeString(1330), rows].Value + "" != "")
            {
                try
                {
                    ComputeGridData(template, template, rows, 30);
                }
                catch (Exception ex)
                {
                    // Reports a 1-based row number, for example row index 4 as 5.
                    ShowMessage(CryptoHelper.DecodeString(1338) + (rows + 1) + CryptoHelper.DecodeString(1346) + ex.Message);
                }
            }

            // Runs after every click, whether or not a recompute happened.
            SaveTempData(template);
            SaveButton.Enabled = true;
        }

        private void OnGridCellMouseDown(object sender, DataGridViewCellMouseEventArgs e)
        {
            // Enables saving only when the setup flag is set and the button is still disabled.
            if (DataTables.TableSetup.bool_save == false || SaveButton.Enabled)
            {
                return;
            }
            SaveButton.Enabled = true;
        }
    }
}
