using System;
using System.Drawing;
using System.IO;

namespace DataTables
{
    public partial class TableSetup
    {
        // Column keys of the detail and statistics grids that the code reads by name; the cell
        // editor's RowProp column is named as E_Table.CreateDataTable names column 11.
        public static string Lb_SPBH = nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(81498);
        public static string Lb_sl = nameof(Lb_sl);
        public static string Lb_SL = nameof(Lb_SL);
        public static string Lb_pjzl = nameof(Lb_pjzl);
        public static string Lb_SC = nameof(Lb_SC);
        public static string Lb_sc = nameof(Lb_sc);
        public static string Lb_zl = nameof(Lb_zl);
        public static string Lb_zzl = nameof(Lb_zzl);
        public static string Lb_jx = nameof(Lb_jx);
        public static string Lb_long = nameof(Lb_long);
        public static string ColRp = nameof(ColRp);
        public static string zhe_dl = nameof(zhe_dl);
        public static string biejing = nameof(biejing);
        public static string bian_jing = nameof(bian_jing);
        public static string zheng_xiang = nameof(zheng_xiang);
        public static string zheng_fx = nameof(zheng_fx);
        public static string gonglv_biaoshi = nameof(gonglv_biaoshi);
        public static string gl = nameof(gl);
        public static string dgv_tongdianliang = nameof(dgv_tongdianliang);
        public static string F2 = nameof(F2);
        /// <summary>Font of the Excel titles and of the cell editor.</summary>
        public static string zsytj = "宋体";
        public static string Lb_kai = "宋体";
        /// <summary>The centred text alignment of a RowProp.</summary>
        public static string Lb_MBTJ = "居中";
        /// <summary>Whether copied rows may be pasted into a grid.</summary>
        public static bool statistical = true;
        /// <summary>Print-style file: Mb names the style (its extension joins the cells), Mbm the file it is saved to.</summary>
        public static string Mb = "样式.txt";
        public static string Mbm = "样式.txt";

        /// <summary>
        /// A setting read as a number; it reads as int, float or bool as the field it is given to
        /// needs. Text that is no number reads as 0 (false); "True" reads as true.
        /// </summary>
        public struct SetupNumber
        {
            readonly double value;
            public SetupNumber(string text)
            {
                value = bool.TryParse(text, out bool b) ? (b ? 1 : 0) : double.TryParse(text, out double d) ? d : 0;
            }
            public static implicit operator int(SetupNumber n) => (int)n.value;
            public static implicit operator float(SetupNumber n) => (float)n.value;
            public static implicit operator double(SetupNumber n) => n.value;
            public static implicit operator bool(SetupNumber n) => n.value != 0;
        }

        public static SetupNumber ToNumber(string text) => new SetupNumber(text);

        static string FormatColor(Color color) => ColorTranslator.ToHtml(color);

        static Color DefaultBackColor() => Color.White;

        static void SetGjzlDefault() => gangjinzhongliang(null);

        /// <summary>Appends a line to the settings log beside the program.</summary>
        static void WriteLog(string text)
        {
            try { File.AppendAllText(Path.Combine(Publics.EssInfo.userPath, "TableSetup.log"), DateTime.Now + " " + text + Environment.NewLine); }
            catch (IOException) { }
        }

        /// <summary>Reads the material list (Llzl) from a file, when it exists.</summary>
        public static void ReadLlzl(string path)
        {
            if (File.Exists(path))
                Llzl = File.ReadAllText(path);
        }
    }
}
