/*
 * Resets a fixed list of TableSetup's static settings to defaults in one pass, then calls
 * gangjinzhongliang with null. Each call overwrites whatever values those settings held before.
 * Text defaults come from Y1F3i8yoos by integer key, while numbers and flags are literals.
 */
using nqpOtXOo470rCyblmb;

namespace DataTables
{
    public partial class TableSetup
    {
        /// <summary>
        /// 获取设置参数
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public static void SetValue()
        {
            // These labels are not written in the source. Each one is looked up at run time
            // through Y1F3i8yoos with its integer key.
            Lb_bt = qAu11ncqB4T8O9KPkm.Y1F3i8yoos(64520);
            Lb_yj = qAu11ncqB4T8O9KPkm.Y1F3i8yoos(64560);
            Lb_cddw = qAu11ncqB4T8O9KPkm.Y1F3i8yoos(64580);
            Lb_cddwxs = 1;
            Lb_jtcdqz = 5;
            Lb_xlcdqz = 10;
            Kzdj = qAu11ncqB4T8O9KPkm.Y1F3i8yoos(64588);
            Tqd = qAu11ncqB4T8O9KPkm.Y1F3i8yoos(64594);
            Mgcs = qAu11ncqB4T8O9KPkm.Y1F3i8yoos(64604);
            Djxs = 1.4F;
            // Gujin and Yanshenlv start as empty strings rather than looked-up text.
            Gujin = "";
            Yanshenlv = "";
            Kqyybb = true;
            Xsjtbh = true;
            Xszgs = true;
            Xsxh = false;
            Xszl = true;
            Myybt = true;
            Dyfm = true;
            Dyhzfm = false;
            Dygmz = false;
            Dycd = true;
            Dyzl = true;
            Dysj = true;
            // All four Lb_ym margins share the same default of 10.
            Lb_ymsbj = 10;
            Lb_ymxbj = 10;
            Lb_ymzbj = 10;
            Lb_ymybj = 10;
            Spjz = true;
            Fzblgg = true;
            Fzblgs = true;
            Blfmbz = true;
            Hbxtfd = true;
            Xhmcybz = true;
            // The default back colour is turned into text by FormatColor, and the result is cast
            // to string before it is stored.
            Lb_bjys = (string)FormatColor(DefaultBackColor());
            Dyhfgx = qAu11ncqB4T8O9KPkm.Y1F3i8yoos(64630);
            Dysjcsj = true;
            Dgjzxzj = 14;
            Dgjzdcd = 12000;
            Dgjzxcd = 1000;
            Dgjzdgs = 99;
            Xgjzdgs = 500;
            Jtxs = qAu11ncqB4T8O9KPkm.Y1F3i8yoos(64664);
            Gjfhzh = false;
            GjfhzhStr = qAu11ncqB4T8O9KPkm.Y1F3i8yoos(64704);
            Crjgbjl = false;
            Arqjwjj = false;
            Ykhfghz = false;
            Lb_lpyj = qAu11ncqB4T8O9KPkm.Y1F3i8yoos(64722);
            Lb_lpys = qAu11ncqB4T8O9KPkm.Y1F3i8yoos(64780);
            Lb_lpbj = qAu11ncqB4T8O9KPkm.Y1F3i8yoos(64788);
            Lpxsfgzf = false;
            Lpxszl = false;
            Hzllbblbz = true;
            Tjbl2xs = false;
            Tjstsl = false;
            Tjtthst = false;
            Szsdklbgb = false;
            Xlcdcycts = false;
            // All four Yslxs settings start at 1.
            Yslxs1 = 1;
            Yslxs2 = 1;
            Yslxs3 = 1;
            Yslxs4 = 1;
            Xczdzj = 10;
            Jgdj = "";
            Azhjj = false;
            Gjagjj = true;
            Ewmnr = qAu11ncqB4T8O9KPkm.Y1F3i8yoos(64802);
            Xswlsj = false;
            // Called last, after every assignment above, with null as its only argument.
            gangjinzhongliang(null);
        }
    }
}
