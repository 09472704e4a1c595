/*
 * Keeps editor settings in a binary file at ConF/Config.sz under the startup folder, and writes
 * dated backup copies of files. GetModel and OpenConfig load the file; they write the defaults
 * first when the file is absent. SaveConfig writes every field back in the versioned order that
 * ReadFile expects. The static ISTime is set when the stored timestamp falls on today, by UdTime1,
 * or by UdTime, which stamps the current time and saves. SaveBack keeps one copy per file per day,
 * and DeleteBackup removes copies dated more than fifteen days back.
 */
using System;
using Snow;
using System.Windows.Forms;
using System.IO;
using System.Text.RegularExpressions;
namespace Template
{
    public class EStep
    {
        static public string vData = " 18.08.16";
        static public bool ISTime = false;

        public string LBianHao = "L1+";
        public string ZBianHao = "Q1+";
        public string BBianHao = "B1+";
        public double LHouDu = 300;
        public double ZHouDu1 = 3000;
        public double ZHouDu = 3000;
        public double BHouDu = 100;
        public int ZhuDongBG = -200;
        public int ZhuDongGD = 200;
        public int MiWeiShu = 2;
        public int WuCha = 50;

        string data1 = "";
        int data2 = 0;
        int data3 = 0;
        string data4 = "";
        string data5 = "";
        int data6 = 30;
        /// <summary>
        /// Defaults to the moment the instance is built, so a config written for the first time
        /// records that time.
        /// </summary>
        double Time1 = System.DateTime.Now.ToOADate();
        string FileUrl = Application.StartupPath + "/ConF/Config.sz";

        //连续版计数 多线程修改  设计版基数
        public string Data1
        {
            get { return data1; }
            set { data1 = value; }
        }
        //图幅文件序号  CAD文件保存类型|图纸比例
        public int Data2
        {
            get { return data2; }
            set { data2 = value; }
        }
        //网格间距
        public int Data3
        {
            get { return data3; }
            set { data3 = value; }
        }
        //流程版本 1月 2号
        public string Data4
        {
            get { return data4; }
            set { data4 = value; }
        }
        //提示流程版本继续
        public string Data5
        {
            get { return data5; }
            set { data5 = value; }
        }
        //图幅数量
        public int Data6
        {
            get { return data6; }
            set { data6 = value; }
        }
        //检测数据日期更新 实例专用
        public void UdTime1()
        {
            string _now = System.DateTime.Now.ToString("yyyy-MM-dd");
            // The stored time counts as today only if it lies strictly between today's 00:00:00
            // and 23:59:59; this method can set ISTime to true but never clears it.
            double dt1 = System.DateTime.Parse(_now + " 00:00:00").ToOADate();
            double dt2 = System.DateTime.Parse(_now + " 23:59:59").ToOADate();
            //当前日期有使用权
            if (this.Time1 > dt1 && this.Time1 < dt2)
            {
                ISTime = true;
            }
        }
        //更新日期 静态实例
        static public void UdTime()
        {
            // Loads first so that only Time1 changes in the saved file; the other settings are
            // written back as they were read.
            EStep pm = new EStep();
            pm.OpenConfig();
            pm.Time1 = System.DateTime.Now.ToOADate();
            pm.SaveConfig();
            ISTime = true;
        }

        //备份文件
        static public void SaveBack(string filePath)
        {
            if (!File.Exists(filePath)) return;
            string _path = Application.StartupPath + "\\文件备份\\";
            if (!Directory.Exists(_path))
            {
                Directory.CreateDirectory(_path);
            }
            string filename = Path.GetFileNameWithoutExtension(filePath);
            // There is one copy per source name per day: a second backup of plan.egc on the same
            // day overwrites plan-<today>.egc.
            _path = _path + filename + "-" + System.DateTime.Now.ToString("yyyy-MM-dd") + ".egc";
            File.Copy(filePath, _path, true);
        }
        //清除过期备份
        static public void DeleteBackup()
        {
            string _path = Application.StartupPath + "\\文件备份\\";
            if (!Directory.Exists(_path)) return;
            // The last yyyy-MM-dd in the file name decides the age; the folder path is not
            // searched.
            string Pattern = @"\d{4}-\d{2}-\d{2}";
            string[] files = Directory.GetFiles(_path);
            foreach (var fname in files)
            {
                if (fname != "" && Regex.IsMatch(Path.GetFileName(fname), Pattern))
                {
                    var temp = Regex.Match(Path.GetFileName(fname), Pattern, RegexOptions.RightToLeft);
                    DateTime strdate1 = DateTime.Parse(temp.Value);

                    // The parsed date is at midnight, while the cut-off keeps the current time of
                    // day. So a backup dated 15 days ago is already deleted, and one dated 14 days
                    // ago is kept.
                    if (strdate1.ToOADate() < System.DateTime.Now.AddDays(-15).ToOADate())
                    {
                        File.Delete(fname);
                    }
                }
            }
        }

        static public EStep GetModel()
        {
            EStep pm = new EStep();
            pm.OpenConfig();
            return pm;
        }
        public void OpenConfig()
        {
            // A missing file is created from the field defaults, and those defaults stay in
            // effect.
            if (!File.Exists(FileUrl))
            {
                this.SaveConfig();
                return;
            }
            SnowFile file = SnowFile.OpenFile(FileUrl);
            this.ReadFile(file);
            file.Close();
        }
        public void SaveConfig()
        {
            SnowFile file = new SnowFile();
            this.WriteFile(file);
            file.SaveFile(FileUrl);
            file.Close();
        }

        //防止流程数据丢失
        static public bool LoadStep()
        {
            // A counter above 100 is reset to 0 both in the config file and in EHelp.Data2, and
            // false is returned. Otherwise nothing changes and true is returned.
            if (EHelp.Data2 > 100)
            {
                EStep pm = GetModel();
                pm.Data2 = 0;
                EHelp.Data2 = pm.Data2;
                pm.SaveConfig();
                return false;
            }

            return true;
        }

        void WriteFile(SnowFile file)
        {
            file.WriteString("EJINTEMPLATECONGFIG");
            // ReadFile branches on this version number. A new field must be appended at the end,
            // with a raised version and a matching guarded read.
            file.WriteInt16(4);
            file.WriteText(LBianHao);
            file.WriteText(ZBianHao);
            file.WriteText(BBianHao);
            file.WriteDouble(LHouDu);
            file.WriteDouble(ZHouDu);
            file.WriteDouble(BHouDu);
            file.WriteDouble(Time1);
            file.WriteText(data1);
            file.WriteInt32(data2);
            file.WriteInt32(data3);
            file.WriteText(data4);
            file.WriteText(data5);
            file.WriteInt32(data6);
            file.WriteDouble(ZHouDu1);

            file.WriteInt32(WuCha);
            file.WriteInt32(MiWeiShu);
            file.WriteInt32(ZhuDongGD);
            file.WriteInt32(ZhuDongBG);
        }
        void ReadFile(SnowFile file)
        {
            // The header string is read and discarded without being checked.
            file.ReadString();
            int Vsion = file.ReadInt16();
            // Files with a version below 4 are read with ReadString for every text field; version
            // 4 and above use ReadText.
            bool isOld = Vsion < 4;
            if (isOld) {
                this.LBianHao = file.ReadString();
                this.ZBianHao = file.ReadString();
                this.BBianHao = file.ReadString();
            } else {
                this.LBianHao = file.ReadText();
                this.ZBianHao = file.ReadText();
                this.BBianHao = file.ReadText();
            }
            this.LHouDu = file.ReadDouble();
            this.ZHouDu = file.ReadDouble();
            this.BHouDu = file.ReadDouble();
            this.Time1 = file.ReadDouble();
            if (isOld) data1 = file.ReadString(); else data1 = file.ReadText();
            data2 = file.ReadInt32();
            data3 = file.ReadInt32();
            if (isOld) {
                data4 = file.ReadString();
                data5 = file.ReadString();
            } else {
                data4 = file.ReadText();
                data5 = file.ReadText();
            }
            data6 = file.ReadInt32();
            // Trailing fields are read only when the version says they are present: ZHouDu1 from
            // 1, WuCha and MiWeiShu from 2, ZhuDongGD and ZhuDongBG from 3. Absent ones keep their
            // defaults.
            if (Vsion > 0) this.ZHouDu1 = file.ReadDouble();
            if (Vsion > 1) {
                this.WuCha = file.ReadInt32();
                this.MiWeiShu = file.ReadInt32();
            }
            if (Vsion > 2) {
                this.ZhuDongGD = file.ReadInt32();
                this.ZhuDongBG = file.ReadInt32();
            }
        }
    }
}
