/*
 * Gives the static fields and properties of TableSetup their starting values inside a static
 * constructor. The runtime runs it once, before the first instance is created or any static member
 * is read. Most text values start as empty strings and most switches as true or false, so code
 * reading them needs no null check. The Has_ values are the exception and start as null. Nothing
 * has to be called first, but one value is read from Publics.EssInfo, so that type's static setup
 * also runs from here.
 */
using System.Collections;
using System.Drawing;

namespace DataTables
{
    public partial class TableSetup
    {
        /// <summary>
        /// If any assignment below throws, TableSetup stays unusable for the rest of the process,
        /// and every later access fails with a TypeInitializationException.
        /// </summary>
        static TableSetup()
        {
            //excel表中第一行第三个单元格
            ExcelPath = "";
            // cid
            C_ID = "unit_set";
            // uid
            Uid = "";
            // 主纸uid
            Uid_hz = "";
            // 目录中填充表体数据id_tableid
            PID_TID = "";
            // 复制标识
            bool_copy = false;
            // 临时注册表查询结果
            bool_checked = false;
            // 已上传挂接图成功
            yishangchuan = false;

            //表体项目的展示模式
            huizongmoshi = "待定";
            //查找和替换
            chazhao = "";
            tihuan = "";
            tx = "";
            // 项目块复制粘帖的arraylist数组
            copyRow = new ArrayList();

            //数据库字段长度
            PWidth = 0;

            //目标表格选择
            linshi = "";
            Lb_xmmc = "";

            GjfhzhS = new string[] { "", "附核 ", "附注" };

            // '因为Excel自动标注时批量摘要填写时未排除未填写婚姻状况的，因此这个参数可以决定批量生成结束后是否自动将婚姻状况栏目中单元格都填充上对应独身
            lzagjfydy = false;
            wtlb = "";

            #region 照片封面参数
            // 封面参数部分
            Lb_fmbz = "";
            // 封面行高
            Lb_hg = 45;

            Fmdwmc = "";
            FmdwmcStr = "";
            // 封面logo
            Fmlogo = "";
            // 封面样卷图片
            Fmyjtp = "";

            // 原材图目容
            Yctm_logoPath = Publics.EssInfo.confPath + "";
            Yctm_xmmc = "";
            Yctm_btmc = "";
            Yctm_bhqz = "";
            Yctm_qzbh = "";
            Mrxm = "";

            // 回涉及背景色
            Hsx_tpdq = "";
            Hsx_ztdx = 14;
            Hsx_wzdq = "";
            #endregion

            #region 卷内目录参数部分

            // 卷内目录默认留白条展示条数
            Lb_xlcdqztz = 0;
            // 案卷本卷有关保管期限、密级、电子文件存储形式、有无外文、档号规则、著录规则等的说明
            Lb_bt = "";
            Lb_yj = "";
            Lb_cddw = "";
            // 案卷本卷成档单位列数
            Lb_cddwxs = 1;
            Lb_jtcdqz = 5;
            Lb_xlcdqz = 10;

            Kzdj = "300";
            Tqd = "1";
            Mgcs = "21";
            // The double literal 1.4 is narrowed to float, the same as 1.4f, and is not held
            // exactly in binary, so equality tests against it are fragile.
            Djxs = (float)1.4;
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
            Lb_ymsbj = 10;
            Lb_ymxbj = 10;
            Lb_ymzbj = 10;
            Lb_ymybj = 10;
            Sfhx = false;
            Spjz = true;
            Fzblgg = true;
            Fzblgs = true;
            Blfmbz = true;
            Hbxtfd = true;
            Xhmcybz = true;
            Lb_bjys = ColorTranslator.ToHtml(Color.MistyRose);
            Dyhfgx = "";
            Dysjcsj = false;

            Dgjzxzj = 14;
            Dgjzdcd = 12000;
            Dgjzxcd = 1000;
            Dgjzdgs = 99;
            Xgjzdgs = 500;
            Jtxs = "";
            Gjfhzh = false;
            GjfhzhStr = "";
            Crjgbjl = false;
            Arqjwjj = false;
            Ykhfghz = false;
            Lb_lpyj = "";
            Lb_lpys = "";
            Lb_lpbj = "";
            Lpxsfgzf = false;
            Lpxszl = false;

            Hzllbblbz = true;
            Tjbl2xs = false;
            Tjstsl = false;
            Tjtthst = false;
            Szsdklbgb = false;
            Xlcdcycts = false;

            Yslxs1 = (float)1.0;
            Yslxs2 = (float)1.0;
            Yslxs3 = (float)1.0;
            Yslxs4 = (float)1.0;

            Xczdzj = 10;
            Jgdj = "";
            Azhjj = false;
            Gjagjj = true;
            Ewmnr = "";
            Xswlsj = false;
            Llzl = "";

            Has_gjzl = null;
            Has_gkcd = null;
            Has_lgwg = null;
            Has_bjwg = null;
            Has_jsdkj = null;
            Has_gjsh = null;
            Has_yccd = null;

            #endregion
        }
    }
}
