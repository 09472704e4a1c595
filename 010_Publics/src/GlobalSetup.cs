/*
 * Holds process-wide settings in static fields, gives them defaults in the static constructor, and
 * moves them to and from a settings file that has one element per line. XmlSerialize writes each
 * field as a tagged text line and escapes the value through EscapeSettingLine. XmlDeserialize
 * loads that file with XmlDocument and assigns each known child of the root element back to its
 * field, parsing numbers and booleans and reading the two lists as JSON. The raw-material length
 * setting is itself JSON: yuancaichangdu builds text of that shape, and SteYuanCaiChangDu splits
 * the stored text into the has_yccd and has_flcd tables. donghao_xiangmu and shezhiguanlian each
 * rebuild a Hashtable from a '》'-separated text file.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Text;
using System.Web.Script.Serialization;
using System.Windows.Forms;
using System.Xml;

namespace Publics
{
    public class GlobalSetup
    {
        // 注册的资料文件名称表
        public static System.Data.DataTable jiantu0 = null;
        // 已经注册的资料文件信息
        public static System.Data.DataTable jiantu1 = null;
        /// <summary>
        /// Only the static constructor sets this flag and xitongbiaoshi here; XmlSerialize and
        /// XmlDeserialize neither write nor read them.
        /// </summary>
        public static bool IsProcessEnabled;
        public static string xitongbiaoshi;

        #region 配置文件中需要强制拷贝的全局变量

        /// <summary>
        /// bool_UpSetup sits inside this region, but it is not among the elements XmlSerialize
        /// writes or XmlDeserialize reads. It keeps whatever value the process assigns.
        /// </summary>
        public static bool bool_UpSetup;
        public static string StatisticsReport;
        /// <summary>
        /// Floats and ints are written by string concatenation and read back with float.Parse or
        /// int.Parse. Both use the current culture's number format.
        /// </summary>
        public static float StretchRatio;
        public static string FormatProportion;
        public static string DeviceCode;
        public static bool IsDimensionHidden;

        // 异常提示内容
        public static string PromptText;

        // 开启异常提示
        public static bool EnablePrompt;
        // 系统异常提示
        public static bool SystemPrompt;

        // 显示尽板补料
        public static bool ShowBaseRatio;

        // 显示尽板废料
        public static bool ShowPercentage;
        // 显示涉外焊锡孔
        public static bool ShowAlarm;
        public static string liang_xx;
        public static string SlabInfo;
        public static string jichu_xx;
        public static string ColumnInfo;
        public static string CadInfo;
        public static string FirstLevelRef;
        public static string SecondLevelRef;
        public static string ThirdLevelRef;
        public static string FourthLevelRef;
        public static string AnnotationColor;
        public static float bzzg;
        public static float AnnotationWidth;

        // 涉外焊锡的范围
        public static float HorizontalGap;

        public static int sqhwzys;
        public static int ListType;

        public static string TableLayout;

        public static int toolStrip_location;

        public static int SplitWidth;

        /// <summary>
        /// MainX to MainHeight and AltX to AltHeight are stored as plain integers. An empty or
        /// non-numeric element makes int.Parse throw, and that ends the load at that element.
        /// </summary>
        public static int MainX;
        public static int MainY;
        public static int MainWidth;
        public static int MainHeight;

        public static int AltX;
        public static int AltY;
        public static int AltWidth;
        public static int AltHeight;
        #endregion
        public static string jxh_lpys;
        /// <summary>
        /// Holds JSON text: an array of three-string arrays, the shape that yuancaichangdu produces
        /// and SteYuanCaiChangDu reads. SteYuanCaiChangDu sets it back to empty when that text
        /// cannot be used.
        /// </summary>
        public static string RawMaterialLength;
        public static string LengthWeight;

        /// <summary>
        /// Both lists are saved as JSON text inside their elements. The load replaces them only
        /// when the element is not empty.
        /// </summary>
        public static List<string> Lb_lmpl;
        public static int[] Lb_lk;

        // 003_DataTables and 005_LANMEREX read these; no settings file holds them.
        public static float hxxk, gssrsz;
        public static bool ygdbwg;
        /// <summary>
        /// tjbb and the two img_ strings start empty, while dszdbc starts null.
        /// </summary>
        public static string tjbb = "", dszdbc, img_XiaZhuang = "", img_ZhuanRen = "";

        /// <summary>
        /// None of these tables is created in the static constructor. Each stays null until its
        /// loader runs: donghao_xiangmu, shezhiguanlian, or SteYuanCaiChangDu for has_yccd and
        /// has_flcd.
        /// </summary>
        public static Hashtable has_dh_xm;
        public static Hashtable has_szgl;
        public static Hashtable has_yccd;
        public static Hashtable has_flcd;

        /// <summary>
        /// Runs once, before the first use of the class. These are the values a field keeps when no
        /// settings file exists or the file lacks that field's element.
        /// </summary>
        static GlobalSetup()
        {
            IsProcessEnabled = false;
            xitongbiaoshi = StringTable.StringLookup.pIFxCpRCA9(2986);
            bool_UpSetup = false;
            StatisticsReport = "Layer2;Layer3;Layer4;Layer5;Layer11;Layer12;Layer13;Layer16";
            StretchRatio = 0.35F;
            FormatProportion = "250,失败,57;上钢,57,2185";
            DeviceCode = "全部显示";
            IsDimensionHidden = false;
            PromptText = "如果写入报错，请与张工联系，确保贴装机程序是最新的";
            EnablePrompt = true;
            SystemPrompt = false;
            ShowBaseRatio = false;
            ShowPercentage = false;
            ShowAlarm = false;
            liang_xx = "A";
            SlabInfo = "B";
            jichu_xx = "J";
            ColumnInfo = StringTable.StringLookup.pIFxCpRCA9(3070);
            CadInfo = "G";
            FirstLevelRef = "1206";
            SecondLevelRef = "1409";
            ThirdLevelRef = "1474|1445|0|0_A方向眼、B方向眼或C方向眼定位孔|2241";
            FourthLevelRef = "1729|1549|0|180_使用量孔、PI孔|2250";
            AnnotationColor = "放置";
            bzzg = 300F;
            AnnotationWidth = 0.7F;
            HorizontalGap = 40F;
            sqhwzys = 0;
            ListType = 100;
            TableLayout = "";
            toolStrip_location = 1;
            SplitWidth = 260;
            MainX = 0;
            MainY = 0;
            MainWidth = 1366;
            MainHeight = 720;
            AltX = 0;
            AltY = 0;
            AltWidth = 800;
            AltHeight = 600;
            jxh_lpys = "红《白《中天《紫《暗红《绿《土黄《蓝";
            RawMaterialLength = "";
            LengthWeight = StringTable.StringLookup.pIFxCpRCA9(3170);
            Lb_lmpl = new List<string>();
            // Starts as an empty array, so a save before any assignment writes "[]", which reads
            // back as an empty array.
            Lb_lk = new int[0];
        }

        // 取得异常长度设置字符串
        public static string yuancaichangdu()
        {
            // Each row holds three strings: the key, the value for has_yccd and the value for
            // has_flcd, in the order SteYuanCaiChangDu reads them. Eleven rows serialize to text
            // like [["a","b","c"],...].
            List<string[]> list = new List<string[]>();
            list.Add(new string[] { StringTable.StringLookup.pIFxCpRCA9(0), StringTable.StringLookup.pIFxCpRCA9(10), StringTable.StringLookup.pIFxCpRCA9(22) });
            list.Add(new string[] { StringTable.StringLookup.pIFxCpRCA9(32), StringTable.StringLookup.pIFxCpRCA9(42), StringTable.StringLookup.pIFxCpRCA9(54) });
            list.Add(new string[] { StringTable.StringLookup.pIFxCpRCA9(64), StringTable.StringLookup.pIFxCpRCA9(74), StringTable.StringLookup.pIFxCpRCA9(86) });
            list.Add(new string[] { StringTable.StringLookup.pIFxCpRCA9(96), StringTable.StringLookup.pIFxCpRCA9(106), StringTable.StringLookup.pIFxCpRCA9(130) });
            list.Add(new string[] { StringTable.StringLookup.pIFxCpRCA9(142), StringTable.StringLookup.pIFxCpRCA9(152), StringTable.StringLookup.pIFxCpRCA9(176) });
            list.Add(new string[] { StringTable.StringLookup.pIFxCpRCA9(188), StringTable.StringLookup.pIFxCpRCA9(198), StringTable.StringLookup.pIFxCpRCA9(222) });
            list.Add(new string[] { StringTable.StringLookup.pIFxCpRCA9(234), StringTable.StringLookup.pIFxCpRCA9(244), StringTable.StringLookup.pIFxCpRCA9(268) });
            list.Add(new string[] { StringTable.StringLookup.pIFxCpRCA9(280), StringTable.StringLookup.pIFxCpRCA9(290), StringTable.StringLookup.pIFxCpRCA9(314) });
            list.Add(new string[] { StringTable.StringLookup.pIFxCpRCA9(326), StringTable.StringLookup.pIFxCpRCA9(336), StringTable.StringLookup.pIFxCpRCA9(360) });
            list.Add(new string[] { StringTable.StringLookup.pIFxCpRCA9(372), StringTable.StringLookup.pIFxCpRCA9(382), StringTable.StringLookup.pIFxCpRCA9(406) });
            list.Add(new string[] { StringTable.StringLookup.pIFxCpRCA9(418), StringTable.StringLookup.pIFxCpRCA9(428), StringTable.StringLookup.pIFxCpRCA9(452) });

            JavaScriptSerializer js = new JavaScriptSerializer();
            // Lifts the serializer's default length limit so long JSON is not rejected.
            js.MaxJsonLength = int.MaxValue;
            return js.Serialize(list);
        }

        public static void donghao_xiangmu()
        {
            // The table is replaced before the file check, so a missing file leaves an empty table
            // rather than the previous contents.
            has_dh_xm = new Hashtable();
            string ptArr = EssInfo.gjbPath + "jxh_dh_xm.ini";
            if (File.Exists(ptArr) == false)
                return;

            using (StreamReader sr = new StreamReader(ptArr, Encoding.UTF8))
            {
                string line;
                while ((line = sr.ReadLine()) != null)
                {
                    if (line == "")
                        continue;
                    // A line "X》Y》Z" splits into three parts and stores key X with value Y; parts
                    // after the second are ignored. Lines without '》' give one part and are
                    // skipped.
                    string[] pt = line.Split(new char[] { '》' });
                    if (pt.Length <= 1)
                        continue;
                    // Hashtable.Add throws ArgumentException on a repeated key. Nothing here
                    // catches it, so it reaches the caller and the lines after it are not loaded.
                    has_dh_xm.Add(pt[0], pt[1]);
                }
                sr.Close();
            }
        }

        public static void shezhiguanlian()
        {
            // Uses the same line format and rules as donghao_xiangmu, but reads from
            // EssInfo.szPath.
            has_szgl = new Hashtable();
            // 如果存在设置文件则载入设置文件的内容
            string ptArr = EssInfo.szPath + "jxh_sz_gl.ini";
            if (File.Exists(ptArr) == false)
                return;

            using (StreamReader sr = new StreamReader(ptArr, Encoding.UTF8))
            {
                string line;
                while ((line = sr.ReadLine()) != null)
                {
                    // 如果文件的内容行是空行则跳过
                    if (line == "")
                        continue;
                    string[] pt = line.Split(new char[] { '》' });
                    if (pt.Length <= 1)
                        continue;
                    has_szgl.Add(pt[0], pt[1]);
                }
                sr.Close();
            }
        }

        /// <summary>
        /// 获取异常原材长度分类
        /// </summary>
        /// <param name="yccd"></param>
        public static void SteYuanCaiChangDu(string yccd)
        {
            try
            {
                JavaScriptSerializer js = new JavaScriptSerializer();
                js.MaxJsonLength = int.MaxValue;
                // Each row's first entry becomes the key in both tables. The second entry goes to
                // has_yccd and the third to has_flcd.
                List<string[]> list = js.Deserialize<List<string[]>>(RawMaterialLength);
                has_yccd = new Hashtable();
                has_flcd = new Hashtable();
                // Example: [["k","v1","v2"]] gives has_yccd["k"] = "v1" and has_flcd["k"] = "v2".
                for (int index = 0; index < list.Count; index++)
                {
                    has_yccd.Add(list[index][0], list[index][1]);
                    has_flcd.Add(list[index][0], list[index][2]);
                }
            }
            catch
            {
                // Any failure, such as malformed JSON, a row with fewer than three entries, or a
                // repeated key, clears the setting. The tables are not reset here, so after a
                // failure inside the loop they hold the rows added before it.
                RawMaterialLength = "";
            }
        }

        /// <summary>
        /// Writes the XML as plain text lines. '&amp;', '&lt;' and '&gt;' in a value are escaped,
        /// so XmlDeserialize reads the value back as it was.
        /// </summary>
        public static void XmlSerialize(string path)
        {
            // List order becomes file order. XmlDeserialize matches elements by name, so only the
            // first and last lines, taken from the string table, have fixed positions.
            List<string> list = new List<string>();

            #region 参数获取
            list.Add(StringTable.StringLookup.pIFxCpRCA9(526));
            list.Add("<添加背钻层名>" + StatisticsReport + "</添加背钻层名>");
            list.Add("<工单输入框大小>" + StretchRatio + "</工单输入框大小>");
            list.Add("<钢片比版分布>" + FormatProportion + "</钢片比版分布>");
            list.Add("<打水账底字显示>" + DeviceCode + "</打水账底字显示>");
            // Booleans concatenate as "True" or "False", which bool.Parse accepts on load.
            list.Add("<是否更新包>" + IsDimensionHidden + "</是否更新包>");
            list.Add("<程序异常跳出，内容提示>" + PromptText + "</程序异常跳出，内容提示>");
            list.Add("<开启异常提示>" + EnablePrompt + "</开启异常提示>");
            list.Add("<系统异常引起冲突提示>" + SystemPrompt + "</系统异常引起冲突提示>");
            list.Add("<是否显示尽板补料>" + ShowBaseRatio + "</是否显示尽板补料>");
            list.Add("<是否显示尽板废料>" + ShowPercentage + "</是否显示尽板废料>");
            list.Add("<是否显示涉外焊锡孔>" + ShowAlarm + "</是否显示涉外焊锡孔>");
            list.Add("<一级功板点层防呆>" + FirstLevelRef + "</一级功板点层防呆>");
            list.Add("<二级功板点层防呆>" + SecondLevelRef + "</二级功板点层防呆>");
            list.Add("<三级功板点层防呆>" + ThirdLevelRef + "</三级功板点层防呆>");
            list.Add("<四级功板点层防呆>" + FourthLevelRef + "</四级功板点层防呆>");
            list.Add("<底层补强层钉板层状态>" + AnnotationColor + "</底层补强层钉板层状态>");
            list.Add("<补强层补强重叠>" + bzzg + "</补强层补强重叠>");
            list.Add(StringTable.StringLookup.pIFxCpRCA9(1238) + AnnotationWidth + StringTable.StringLookup.pIFxCpRCA9(1254));
            list.Add("<涉外焊锡的范围>" + HorizontalGap + "</涉外焊锡的范围>");
            list.Add("<师傅手动保存时长>" + sqhwzys + "</师傅手动保存时长>");
            list.Add("<导向孔数据交换时最少数量>" + ListType + "</导向孔数据交换时最少数量>");
            list.Add("<一键完铜资料临时加载>" + TableLayout + "</一键完铜资料临时加载>");
            list.Add("<菜单工具栏图标位置>" + toolStrip_location + "</菜单工具栏图标位置>");
            list.Add("<标题栏低于工作区高度>" + SplitWidth + "</标题栏低于工作区高度>");
            list.Add("<菜单工具栏位置>" + MainX + "</菜单工具栏位置>");
            list.Add("<菜单工具栏立位置>" + MainY + "</菜单工具栏立位置>");
            list.Add("<菜单工具栏宽度>" + MainWidth + "</菜单工具栏宽度>");
            list.Add("<菜单工具栏高度>" + MainHeight + "</菜单工具栏高度>");
            list.Add("<捕捉窗口原始，X坐标>" + AltX + "</捕捉窗口原始，X坐标>");
            list.Add("<捕捉窗口原始，Y坐标>" + AltY + "</捕捉窗口原始，Y坐标>");
            list.Add("<捕捉窗口截止，宽度>" + AltWidth + "</捕捉窗口截止，宽度>");
            list.Add("<捕捉窗口截止，高度>" + AltHeight + "</捕捉窗口截止，高度>");
            list.Add("<最小线宽线距4.5>" + jxh_lpys + "</最小线宽线距4.5>");
            list.Add("<异常原材料长度定义>" + RawMaterialLength + "</异常原材料长度定义>");
            list.Add(StringTable.StringLookup.pIFxCpRCA9(1912) + LengthWeight + StringTable.StringLookup.pIFxCpRCA9(1936));
            list.Add("<两字母形象占位符字母>" + liang_xx + "</两字母形象占位符字母>");
            list.Add("<异形板外形象占位符字母>" + SlabInfo + "</异形板外形象占位符字母>");
            list.Add(StringTable.StringLookup.pIFxCpRCA9(2054) + ColumnInfo + StringTable.StringLookup.pIFxCpRCA9(2074));
            list.Add("<CAD资料形象占位符字母>" + CadInfo + "</CAD资料形象占位符字母>");
            list.Add("<基础形象占位符字母>" + jichu_xx + "</基础形象占位符字母>");

            JavaScriptSerializer js = new JavaScriptSerializer();
            js.MaxJsonLength = int.MaxValue;
            // The lists are stored as JSON text inside an element. On load the list is replaced
            // whenever the element holds text, so only an empty element keeps the current list.
            list.Add("<料号名品显示列表>" + js.Serialize(Lb_lmpl) + "</料号名品显示列表>");
            // An int array such as {3, 5} is written as "[3,5]"; escaping leaves that text
            // unchanged.
            list.Add(StringTable.StringLookup.pIFxCpRCA9(2234) + js.Serialize(Lb_lk) + StringTable.StringLookup.pIFxCpRCA9(2252));
            list.Add(StringTable.StringLookup.pIFxCpRCA9(2272));
            #endregion

            // false overwrites any existing file rather than appending to it.
            StreamWriter sw = new StreamWriter(path, false, Encoding.UTF8);
            foreach (string text in list)
            {
                // Example: "<A>x<y</A>" is written as "<A>x&lt;y</A>", and XmlDocument's InnerText
                // gives "x<y" back on load.
                sw.WriteLine(EscapeSettingLine(text));
            }
            sw.Close();
        }

        /// <summary>
        /// One setting line, "&lt;Name&gt;value&lt;/Name&gt;", with '&amp;', '&lt;' and '&gt;' in
        /// the value escaped. Lines without a value (the root tags) come back as they are.
        /// TableSetup in 003 writes its settings file with it too.
        /// </summary>
        public static string EscapeSettingLine(string text)
        {
            // Example: for "<A>x<y</A>", start is 3 (just past the first '>') and end is 6 (the
            // last "</"), so the value is "x<y". The first '>' always closes the opening tag, and
            // the last "</" always opens the closing tag, even when the value holds '<' or '>'.
            int start = text.IndexOf('>') + 1;
            int end = text.LastIndexOf("</");
            // An opening root line has no "</", so end is -1. A closing line "</R>" gives start 4
            // and end 0. Both come back unchanged.
            if (end < start)
            {
                return text;
            }
            // '&' is replaced first so that the '&' in the added "&lt;" and "&gt;" is not escaped
            // a second time.
            string value = text.Substring(start, end - start).Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;");
            return text.Substring(0, start) + value + text.Substring(end);
        }

        public static void XmlDeserialize(string path)
        {
            try
            {
                JavaScriptSerializer js = new JavaScriptSerializer();
                js.MaxJsonLength = int.MaxValue;
                if (File.Exists(path) == false)
                    return;

                XmlDocument xmlDoc = new XmlDocument();
                // With no resolver, external DTDs or entities named in the file are not fetched
                // while loading.
                xmlDoc.XmlResolver = null;
                xmlDoc.Load(path);
                // Takes the first node that matches the string-table path as the root. If nothing
                // matches, the foreach below throws on the null element, and the catch handles it.
                XmlElement tmpEl = (XmlElement)xmlDoc.SelectNodes(StringTable.StringLookup.pIFxCpRCA9(2304))[0];
                foreach (XmlNode tmpElNode in tmpEl)
                {
                    string name = tmpElNode.Name;
                    // InnerText turns &amp;, &lt; and &gt; back into the characters that
                    // EscapeSettingLine replaced.
                    string text = tmpElNode.InnerText;

                    // Names must match exactly. Unknown elements are ignored, and a field whose
                    // element is absent keeps its current value. A parse exception stops the loop,
                    // and the assignments made before it stay in place.
                    if (name == "添加背钻层名")
                        StatisticsReport = text;
                    else if (name == "工单输入框大小")
                        StretchRatio = float.Parse(text);
                    else if (name == "钢片比版分布")
                        FormatProportion = text;
                    else if (name == "打水账底字显示")
                        DeviceCode = text;
                    else if (name == "是否更新包")
                        IsDimensionHidden = bool.Parse(text);
                    else if (name == "程序异常跳出，内容提示")
                        PromptText = text;
                    else if (name == "开启异常提示")
                        EnablePrompt = bool.Parse(text);
                    else if (name == "系统异常引起冲突提示")
                        SystemPrompt = bool.Parse(text);
                    else if (name == "是否显示尽板补料")
                        ShowBaseRatio = bool.Parse(text);
                    else if (name == "是否显示尽板废料")
                        ShowPercentage = bool.Parse(text);
                    else if (name == "是否显示涉外焊锡孔")
                        ShowAlarm = bool.Parse(text);
                    else if (name == "一级功板点层防呆")
                        FirstLevelRef = text;
                    else if (name == "二级功板点层防呆")
                        SecondLevelRef = text;
                    else if (name == "三级功板点层防呆")
                        ThirdLevelRef = text;
                    else if (name == "四级功板点层防呆")
                        FourthLevelRef = text;
                    else if (name == "底层补强层钉板层状态")
                        AnnotationColor = text;
                    else if (name == "补强层补强重叠")
                        bzzg = float.Parse(text);
                    else if (name == StringTable.StringLookup.pIFxCpRCA9(2586))
                        AnnotationWidth = float.Parse(text);
                    else if (name == "涉外焊锡的范围")
                        HorizontalGap = float.Parse(text);
                    else if (name == "师傅手动保存时长")
                        sqhwzys = int.Parse(text);
                    else if (name == "导向孔数据交换时最少数量")
                        ListType = int.Parse(text);
                    else if (name == "一键完铜资料临时加载")
                        TableLayout = text;
                    else if (name == "菜单工具栏图标位置")
                        toolStrip_location = int.Parse(text);
                    else if (name == "标题栏低于工作区高度")
                        SplitWidth = int.Parse(text);
                    else if (name == "菜单工具栏位置")
                        MainX = int.Parse(text);
                    else if (name == "菜单工具栏立位置")
                        MainY = int.Parse(text);
                    else if (name == "菜单工具栏宽度")
                        MainWidth = int.Parse(text);
                    else if (name == "菜单工具栏高度")
                        MainHeight = int.Parse(text);
                    else if (name == "捕捉窗口原始，X坐标")
                        AltX = int.Parse(text);
                    else if (name == "捕捉窗口原始，Y坐标")
                        AltY = int.Parse(text);
                    else if (name == "捕捉窗口截止，宽度")
                        AltWidth = int.Parse(text);
                    else if (name == "捕捉窗口截止，高度")
                        AltHeight = int.Parse(text);
                    else if (name == "最小线宽线距4.5")
                        jxh_lpys = text;
                    else if (name == "异常原材料长度定义")
                        RawMaterialLength = text;
                    else if (name == StringTable.StringLookup.pIFxCpRCA9(2838))
                        LengthWeight = text;
                    else if (name == "两字母形象占位符字母")
                        liang_xx = text;
                    else if (name == "异形板外形象占位符字母")
                        SlabInfo = text;
                    else if (name == StringTable.StringLookup.pIFxCpRCA9(2894))
                        ColumnInfo = text;
                    else if (name == "CAD资料形象占位符字母")
                        CadInfo = text;
                    else if (name == "基础形象占位符字母")
                        jichu_xx = text;
                    else if (name == "料号名品显示列表" && text.Length > 0)
                        Lb_lmpl = js.Deserialize<List<string>>(text);
                    else if (name == StringTable.StringLookup.pIFxCpRCA9(2964) && text.Length > 0)
                        Lb_lk = js.Deserialize<int[]>(text);
                }
            }
            catch (Exception ee)
            {
                // The error is shown but not rethrown, so the caller continues with whatever
                // fields were set before the failure.
                MessageBox.Show(ee.Message, "系统提示", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
            }
        }
    }
}
