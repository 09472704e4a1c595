namespace DataTables
{
    // Column keys of the detail-table code, each the text of its own name.

    /// <summary>Keys of the processing-order columns.</summary>
    public static class ColIndex
    {
        public const string Bz = "Bz";
        public const string Djsl = "Djsl";
        public const string Fen = "Fen";
        public const string Flfa = "Flfa";
        public const string Jdfb = "Jdfb";
        public const string Mchj = "Mchj";
        public const string Oth = "Oth";
        public const string Qz = "Qz";
        public const string Scfh = "Scfh";
        public const string Teje = "Teje";
        public const string Tzm = "Tzm";
        public const string Xz = "Xz";
        public const string Ycc = "Ycc";
        public const string Zlbh = "Zlbh";
    }

    /// <summary>Keys of the cable and profile table columns and values.</summary>
    public static class Constants
    {
        public const string 中间文件名 = "中间文件名";
        public const string 单位重量 = "单位重量";
        public const string 型材密度 = "型材密度";
        public const string 导体外径 = "导体外径";
        public const string 导体计算公式 = "导体计算公式";
        public const string 手动计算 = "手动计算";
        public const string 数量 = "数量";
        public const string 断面型材编码 = "断面型材编码";
        public const string 构件 = "构件";
        public const string 线芯直径 = "线芯直径";
        public const string 计算数据文件名 = "计算数据文件名";
        public const string 计算方式 = "计算方式";
        public const string 跳过重量计算 = "跳过重量计算";
        public const string 长度公式 = "长度公式";
        public const string 长度图形 = "长度图形";
    }

    /// <summary>
    /// Keys of the detail-grid columns its key handler reads. Where the code shows the column, the
    /// key is its name as E_Table.CreateDataTable gives it: the shape bytes (column 1), the weight
    /// (column 8, saved as a float and totalled as the table's weight) and the RowProp bytes
    /// (column 11).
    /// </summary>
    public static class CBale
    {
        public static readonly string RowPrice = nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(81250);
        public const string Rowchai = "Rowchai";
        public static readonly string Rowieee = nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(81498);
        public const string Rowje = "Rowje";
        public const string Rowsh = "Rowsh";
        public const string Rowshuliang = "Rowshuliang";
        public const string Rowtf = "Rowtf";
        public const string Rowxuhao = "Rowxuhao";
        public static readonly string Rowzhongliang = nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(81426);
    }

    /// <summary>Keys of the cut-list columns.</summary>
    public static class ColName
    {
        public const string DuanCaiChangDu = "DuanCaiChangDu";
        public const string DuanCaiGen = "DuanCaiGen";
        public const string SHuJuCunFangLuJing = "SHuJuCunFangLuJing";
        public const string WangDianBianHao = "WangDianBianHao";
        public const string YuanJianCaiCheng = "YuanJianCaiCheng";
        public const string YuanJianCaiChengZhong = "YuanJianCaiChengZhong";
        public const string ZhongLiangKeHuDe = "ZhongLiangKeHuDe";
    }

    /// <summary>The columns of the member table, in their order in the grid.</summary>
    public enum ENameE { 件号, 规格, 材质, 长度, 构件数量, 重量, 料编号 }

    /// <summary>Weight units.</summary>
    public enum ENameU { 吨 }

    public static class ENameExtensions
    {
        /// <summary>The column index of a member-table column.</summary>
        public static int Ordinal(this ENameE name) => (int)name;
    }
}
