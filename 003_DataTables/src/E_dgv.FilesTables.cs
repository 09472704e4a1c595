/*
 * Extension members of the E_dgv grid that handle images, files and strings. ZoomPicture shrinks a
 * bitmap to fit a target box, keeping its aspect ratio, and centres it on a transparent canvas.
 * Open and Saveas wrap the file dialogs. Saveas also turns one or two grids into DataTables
 * through DataGridViewToDataTable and hands them to BinarySerialize. DataTableToDataGridView
 * copies a table back into a grid by column position. TextSplit and ReplaceSign are small string
 * helpers.
 */
using System;
using System.IO;
using System.Data;
using System.Drawing;
using System.Web.UI;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using System.Collections;
using System.Net.Mail;
using System.Data.SqlClient;
using System.Drawing.Imaging;

using Publics;
using Ediagram;

namespace DataTables
{
    public partial class E_dgv:DataGridView
    {
        #region DataGridView 截图
        /// <summary>
        /// zoom
        /// </summary>
        /// <param name="SourceImage"></param>
        /// <param name="TargetWidth"></param>
        /// <param name="TargetHeight"></param>
        /// <returns></returns>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public Bitmap ZoomPicture(Bitmap SourceImage, int TargetWidth, int TargetHeight)
        {
            int SourceWidth;
            int SourceHeight;
            Bitmap TargetImage;
            Graphics g;
            try
            {
                TargetImage = new Bitmap(TargetWidth, TargetHeight);
                g = Graphics.FromImage(TargetImage);
                g.Clear(Color.Transparent);
                SourceWidth = SourceImage.Width;
                SourceHeight = SourceImage.Height;

                // Only the width is too large, so the image is scaled to the target width and its
                // height follows the same ratio. Integer division truncates, so 800x100 into
                // 200x200 gives 200x25.
                if (SourceWidth > TargetWidth && SourceHeight <= TargetHeight)
                {
                    SourceHeight = SourceHeight * TargetWidth / SourceWidth;
                    SourceWidth = TargetWidth;
                }
                else
                {
                    if (SourceWidth <= TargetWidth && SourceHeight > TargetHeight)
                    {
                        SourceWidth = SourceWidth * TargetHeight / SourceHeight;
                        SourceHeight = TargetHeight;
                    }
                    else
                    {
                        // Both sides are too large, so the image is first fitted by width and
                        // refitted by height if still too tall. For 300x600 into 200x200 the width
                        // fit gives 200x400, then the height fit gives 100x200, drawn at (50,0).
                        // An image that already fits keeps its size and is only centred.
                        if (SourceWidth > TargetWidth && SourceHeight > TargetHeight)
                        {
                            SourceHeight = SourceHeight * TargetWidth / SourceWidth;
                            SourceWidth = TargetWidth;
                            if (SourceHeight > TargetHeight)
                            {
                                SourceWidth = SourceImage.Width * TargetHeight / SourceImage.Height;
                                SourceHeight = TargetHeight;
                            }
                        }
                    }
                }

                // The offsets centre the scaled image, and the uncovered margins stay transparent.
                // On success the source bitmap is disposed, so callers must not use it afterwards.
                // Any exception makes the method return null instead.
                g.DrawImage(SourceImage, (TargetWidth - SourceWidth) / 2, (TargetHeight - SourceHeight) / 2, SourceWidth, SourceHeight);
                SourceImage.Dispose();
                return TargetImage ;
            }
            catch                                  //失败
            {
                return null;
            }
        }
        #endregion

        #region 新增方法
        /// <summary>
        /// 文件打开
        /// </summary>
        /// <param name="initialDirectory"></param>
        /// <param name="filter"></param>
        /// <param name="title"></param>
        /// <returns></returns>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public string Open(string initialDirectory, string filter, string title)
        {
            string path = "";
            OpenFileDialog ofd = new OpenFileDialog();//创建新的listfile
            ofd.InitialDirectory = initialDirectory;//打开目录
            ofd.Filter = filter;
            ofd.Title = title;
            bool enter = (ofd.ShowDialog() == DialogResult.OK);//条件判断，如果是ok
            if (enter)
            {
                path = ofd.FileName;//这个文件的绝对路径
            }
            // Returns an empty string when the dialog is cancelled.
            return path;
        }

        /// <summary>
        /// 文件另存
        /// </summary>
        /// <param name="path"></param>
        /// <param name="suffix"></param>
        /// <param name="dgv1"></param>
        /// <param name="dgv2"></param>
        /// <returns></returns>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public string Saveas(string path, string suffix, DataGridView dgv1 = null, DataGridView dgv2 = null)
        {
            string savePath = "";
            // For "C:\data\plan.xml" this gives the file name "plan.xml", the name "plan" (last
            // four characters cut off) and the initial directory "C:\data\". A file name shorter
            // than four characters makes Substring throw.
            string fileName = path.Substring(path.LastIndexOf("\\") + 1);
            string name = fileName.Substring(0, fileName.Length - 4);
            SaveFileDialog sfd = new SaveFileDialog();//另存为
            bool enter;
            ArrayList ar2;
            sfd.InitialDirectory = path.Substring(0, path.LastIndexOf("\\") + 1);
            // Each description is followed by its pattern, as a dialog's filter needs.
            sfd.Filter = "XML文件(*.xml)|*.xml|RTF文件(*.rtf)|*.rtf";
            sfd.Title = "保存为";
            sfd.FileName = name;
            enter = sfd.ShowDialog() == DialogResult.OK;
            if (enter)
            {
                savePath = sfd.FileName;
            }
            // Without a chosen path or a first grid, only the path is returned and nothing is
            // written.
            if (savePath == "" || dgv1 == null)
            {
                return savePath;
            }
            // A path ending in the filter's description text plus suffix is refused and the dialog
            // is shown again. The nested call's result is not used, and this call returns an empty
            // string.
            if (savePath.EndsWith("XML文件(*.xml)" + suffix))
            {
                MessageBox.Show("不能修改文件名，文件不能另存", "另存为", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                savePath = "";
                Saveas(path, suffix, dgv1, dgv2);
                return savePath;
            }
            // With two grids, both tables go into one ArrayList in the order dgv1, dgv2. Otherwise
            // the table built from this grid itself is serialized, not dgv1.
            if (dgv2 != null)
            {
                ar2 = new ArrayList();
                ar2.Add(DataGridViewToDataTable(dgv1));
                ar2.Add(DataGridViewToDataTable(dgv2));
                BinarySerialize(savePath, ar2);
            }
            else
            {
                BinarySerialize(savePath, DataGridViewToDataTable(this));
            }
            return savePath;
        }
        #endregion

        #region 从Datagridview到Datatable
        /// <summary>  
        /// DataGridView生成DataTable
        /// </summary>  
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public DataTable DataGridViewToDataTable(DataGridView dgv, string xx = "")
        {
            DataTable dt = new DataTable();//定义一个DataTable

            foreach (DataGridViewColumn dgvc in dgv.Columns)
            {
                // The StatusImg column is typed as byte[] only when the grid has more than 10
                // columns. Every other column is added with the default string type.
                if (dgv.ColumnCount > 10 && dgvc.Name == "StatusImg")
                {
                    dt.Columns.Add(dgvc.Name, typeof(byte[]));
                }
                else
                {
                    dt.Columns.Add(dgvc.Name);
                }
            }
            // The last grid row is not copied. Cells whose value is null stay DBNull in the table.
            for (int i = 0; i < dgv.RowCount - 1; i++)//把每行记录添加到Datatable
            {
                DataRow dr = dt.NewRow();
                for (int j = 0; j < dt.Columns.Count; j++)
                {
                    if (dgv[j, i].Value != null)
                    {
                        dr[j] = dgv[j, i].Value;
                    }
                }
                dt.Rows.Add(dr);
            }
            // With this marker, column index 12 (so at least 13 columns are needed) has any text
            // longer than 30 characters cut down to its file name. For example, a long full path
            // ending in "plan.xml" becomes "plan.xml".
            if (xx == "方案编号")
            {
                for (int i = 0; i < dt.Rows.Count; i++)
                {
                    string text = dt.Rows[i][12].ToString();
                    if (text.Length > 30)
                    {
                        dt.Rows[i][12] = Path.GetFileName(text);
                    }
                }
            }
            return dt;
        }

        /// <summary>
        /// DataTable导入到DataGridView
        /// </summary>
        /// <param name="dt"></param>
        /// <param name="dgv"></param>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public void DataTableToDataGridView(DataTable dt, DataGridView dgv)
        {
            // Existing rows are cleared only when there is more than one row. Table column j is
            // then written to grid column j, so the grid needs at least as many columns as the
            // table.
            if (dgv.RowCount > 1)
            {
                dgv.Rows.Clear();//清空DataGridView中的数据。
            }
            for (int i = 0; i < dt.Rows.Count; i++)//把DataTable中得到的数据添加到DataGridView中
            {
                dgv.Rows.Add();
                for (int j = 0; j < dt.Columns.Count; j++)
                {
                    dgv[j, i].Value = dt.Rows[i][j];
                }
            }
        }
        #endregion

        /// <summary>
        /// 字符串分割查找
        /// </summary>
        /// <param name="str"></param>
        /// <param name="sign"></param>
        /// <param name="sequence"></param>
        /// <returns></returns>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public string TextSplit(string str, string sign, int sequence)
        {
            string ss = "";                     //定义变量ss，用于存储与索引sequence相同的子字符串
            if (!string.IsNullOrEmpty(str))
            {
                // Only the first character of sign is used as the separator, and an empty sign
                // throws. For "a,b,c" with "," and sequence 1 the result is "b". Any sequence
                // other than 0 or 1, or a missing second piece, returns "".
                string[] s = str.Split(sign[0]);  //以特殊字符分割字符串
                if (sequence == 0)             //如果索引为0
                {
                    ss = s[0];
                }
                else if (sequence == 1 && s.Length > 1)   //如果索引为1
                {
                    ss = s[1];
                }
            }
            return ss;                         //返回变量ss
        }

        /// <summary>
        /// 将字符串中指定的几个字符进行替换
        /// </summary>
        /// <param name="str">原字符串</param>
        /// <param name="sign1">待替换子字符串段，各段以|间隔</param>
        /// <param name="sign2">目标值</param>
        /// <returns>替换后的新字符串</returns>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public string ReplaceSign(string str, string sign1, string sign2)
        {
            if (str != null)                   //如果字符串str不为空
            {
                // For "a-b_c" with "-|_" and " " the result is "a b c". Segments are replaced in
                // order, so a later segment can also match text that an earlier replacement
                // inserted.
                string[] arr = sign1.Split('|');//以特殊字符分割字符串
                for (int i = 0; i < arr.Length; i++)
                {
                    // Empty segments, such as those from "||", are skipped because string.Replace
                    // throws on an empty old value. A null sign1 would throw at the Split above.
                    if (arr[i] != "")          //如果在数组arr中存在待替换子字符串段arr[i](不为null)
                    {
                        str = str.Replace(arr[i], sign2);
                    }
                }
            }
            return str;                        //返回替换后的新字符串str
        }
    }
}
