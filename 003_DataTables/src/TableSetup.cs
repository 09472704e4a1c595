/*
 * Holds the program's shared settings and working state as public static fields on one class, with
 * no methods. Any code can read and write them directly, so a value set by one caller stays
 * visible to every later reader until something overwrites it. Fields with an initializer start
 * with that value. The rest start at their type's default: null for strings, arrays and
 * Hashtables, 0 for numbers, false for bools. No locking or validation happens here, so callers
 * decide the order of writes and reads.
 */
using System.Collections;
namespace DataTables
{
    public partial class TableSetup
    {
        /// <summary>
        /// These string fields start as "" rather than null, so calls such as Length or Trim on
        /// them before assignment do not throw NullReferenceException.
        /// </summary>
        public static string ExcelPath = "";/*当前Excel文件名*/
        public static string C_ID = "";/*当前GUID*/
        public static string Uid = "";/*当前上传人ID*/
        public static string Uid_hz = "";
        public static string PID_TID = "";
        /// <summary>
        /// The flags start false and, being static, keep whatever a caller last set until code
        /// resets them explicitly.
        /// </summary>
        public static bool bool_save = false;
        public static bool bool_copy = false;
        public static bool bool_checked = false;
        public static bool yishangchuan = false;
        public static string huizongmoshi = "";
        public static string chazhao = "";
        public static string tihuan = "";
        public static bool bool_lock = false;
        public static string tx = "";
        /// <summary>
        /// Stays null until assigned. ArrayList stores object, so each element read back needs a
        /// cast to its real type.
        /// </summary>
        public static ArrayList copyRow = null;
        public static int PWidth = 0;
        public static string linshi = "";

        //---封面工程名称
        public static string Lb_xmmc = "";/*项目名称*/
        /// <summary>
        /// Has no initializer, so it is null; reading Length or indexing it before assignment
        /// throws.
        /// </summary>
        public static string[] GjfhzhS;
        public static bool lzagjfydy = false;/*离子按工件分页打印*/
        public static string wtlb;
        //---封面编制
        public static string Lb_fmbz = "";/*封面编制*/
        public static int Lb_hg = 0;
        public static string Fmdwmc = "";
        public static string FmdwmcStr = "";
        public static string Fmlogo = "";
        public static string Fmyjtp = "";
        //---右侧条码
        public static string Yctm_logoPath = "";/*右侧条码*/
        public static string Yctm_xmmc = "";/*右侧条码*/
        public static string Yctm_btmc = "";/*右侧条码*/
        public static string Yctm_bhqz = "";/*右侧条码*/
        public static string Yctm_qzbh = "";/*右侧条码*/

        //---下拉框表
        public static string Mrxm = "";
        /// <summary>
        /// Stored as the strings "15" and "30", so any numeric use has to parse them first.
        /// </summary>
        public static string Hsx_tpdq = "15";/*红黑线-图片区默认值*/
        /// <summary>
        /// Starts at -1, unlike the other int fields here, which start at 0 by initializer or
        /// default.
        /// </summary>
        public static int Hsx_ztdx = -1;/*红黑线-字体大小*/
        public static string Hsx_wzdq = "30";/*红黑线-文字区默认值等比例*/
        //-------------表头------------------------
        //---01左侧目录
        public static int Lb_xlcdqztz = 108;/*下料长度前置调整：*/
        //---02标题
        public static string Lb_bt = "";/*标题*/
        //---03无损探伤
        public static string Lb_yj;/*无损探伤_原件*/
        /// <summary>
        /// This field and the following strings without initializers are null, not "", so string
        /// members on them need a null check first.
        /// </summary>
        public static string Lb_cddw;/*无损探伤_长度单位*/
        /// <summary>
        /// Uninitialized int fields like this default to 0.
        /// </summary>
        public static int Lb_cddwxs;/*无损探伤_长度单位_小数*/
        public static int Lb_jtcdqz;/*无损探伤_交替长度前置：*/
        public static int Lb_xlcdqz;/*无损探伤_下料长度前置：*/
        public static string Kzdj;/*无损探伤_控制点距：*/
        public static string Tqd;/*无损探伤_铁桥点*/
        //---04板材目录
        public static string Mgcs;/*薄板目录_每隔厘米打印示宽_厚度单位*/
        /// <summary>
        /// Declared float, so arithmetic that mixes it with the int fields is promoted to float.
        /// </summary>
        public static float Djxs;/*薄板目录_每隔厘米打印示宽_厚度单位_小数*/
        public static string Gujin;
        public static string Yanshenlv;/*薄板目录_延伸率标准值_厚度单位*/
        //---05数根图纸首页下方信息、单元尺寸表头
        public static bool Kqyybb = false;/*开启杂项布板*/
        public static bool Xsjtbh = false;/*数根图纸下方显示‘交替标号’;*/
        public static bool Xszgs = false;/*数根图纸下方显示‘总根数’*/
        public static bool Xsxh = false;/*数根图纸下方显示‘序号’;*/
        public static bool Xszl = false;/*数根图纸下方显示‘重量’;*/
        public static bool Myybt = false;/*每右页带表头	*/
        public static bool Dyfm = false;/*打印封面;*/
        public static bool Dyhzfm = false;/*打印汇总封面(大型结构件)	*/
        public static bool Dygmz = false;/*打印钢印号;*/
        public static bool Dycd = false;/*打印长度;*/
        public static bool Dyzl = false;/*打印重量;*/
        public static bool Dysj = false;/*打印时间;*/
        public static int Lb_ymsbj;/*页面上边距*/
        public static int Lb_ymxbj;/*页面下边距*/
        public static int Lb_ymzbj;/*页面左边距*/
        public static int Lb_ymybj;/*页面右边距*/

        public static bool Sfhx = false;/*数根图纸显示“红线”	*/
        public static bool Spjz = false;/*水平居中	*/
        public static bool Fzblgg = false;/*辅助板裂沟槽在板料右侧*/
        public static bool Fzblgs = false;/*辅助板裂沟槽在板料左侧*/
        //---用料图纸布板设置项
        public static bool Blfmbz = false;/*布板是否分母取整*/
        public static bool Hbxtfd = false;/*薄板下方显示指导线孔*/
        public static bool Xhmcybz = false;/*更新材质牌号和示宽厚度的时候重新标注*/
        public static string Lb_bjys;/*板料颜色设置*/
        //---图纸间隔前置选项
        public static string Dyhfgx;/*打印画分割线*/
        public static bool Dysjcsj;/*打印时间前加上系统时间*/
        public static int Dgjzxzj = 0;/*单根距周相*/
        public static int Dgjzdcd = 0;/*单根距长度*/
        public static int Dgjzxcd = 0;/*向长度单根距*/
        public static int Dgjzdgs = 0;/*单根总根数距*/
        public static int Xgjzdgs = 0;/*汇总总根数距*/

        /// <summary>
        /// No initializer, so it is null until assigned.
        /// </summary>
        public static string Jtxs;/*交替号*/
        public static bool Gjfhzh;
        public static string GjfhzhStr;

        //---表头附加说明选项
        public static bool Crjgbjl = false;/*出如焦耗比记录*/
        public static bool Arqjwjj = false;/*氩弧切下料弧静温度_℃*/
        public static bool Ykhfghz = false;/*需要钥孔*/
        public static string Lb_lpyj = "";/*粒片_原件*/
        public static string Lb_lpys = "";/*粒片_余色*/
        public static string Lb_lpbj;/*粒片_压边宽度*/
        public static bool Lpxsfgzf = false;/*粒片_显示分隔符号,*/
        public static bool Lpxszl = false;/*粒片_显示重量*/
        public static bool Hzllbblbz = false;/*自动汇总材料状态为“不用料标注”的数量_自切割申报表*/
        public static bool Tjbl2xs = false;/*统一保留2位小数	*/
        public static bool Tjstsl = false; /*统一上舍数量（清除交替表号里的小数）	*/
        public static bool Tjtthst = false;/*统一掏桶后上舍数量	*/
        public static bool Szsdklbgb = false;/*设置锁定客料宝贝更新*/
        public static bool Xlcdcycts = false;/*下料长度从余料池提数*/
        /// <summary>
        /// These floats default to 0f. Dividing by one before it is set yields Infinity or NaN
        /// instead of throwing, because float division by zero does not raise an exception.
        /// </summary>
        public static float Yslxs1;
        public static float Yslxs2;
        public static float Yslxs3;
        public static float Yslxs4;
        public static int Xczdzj;
        public static string Jgdj = "";/*加工等级*/
        public static bool Azhjj = false;
        public static bool Gjagjj = false;
        public static string Ewmnr = "";
        public static bool Xswlsj = false;
        public static string Llzl = "";
        /// <summary>
        /// Each Hashtable stays null until something creates it, so indexing first throws
        /// NullReferenceException. Once created, values come back as object and need a cast, and
        /// looking up a missing key returns null rather than throwing.
        /// </summary>
        public static Hashtable Has_gjzl;//工件质量
        public static Hashtable Has_gkcd;//工艺割孔长度
        public static Hashtable Has_lgwg;//镰铬网格
        public static Hashtable Has_bjwg;//边角网格
        public static Hashtable Has_jsdkj;//加速点距
        public static Hashtable Has_gjsh;//割件烧回
        public static Hashtable Has_yccd;
    }
}
