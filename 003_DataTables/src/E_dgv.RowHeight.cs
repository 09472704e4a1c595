/*
 * Adds per-row formatting to the DataGridView subclass E_dgv, driven by a RowProp record kept in
 * each row's last column, plus a helper that compiles and runs C# source and one that measures
 * text width. The SetupRowHeight overloads read that record as bytes through RowProp.Read_RowProp,
 * while the _mb overloads read it as an XML string; both apply a background color and a height
 * scaled by the xtxsbl field. shezhihanggeshi goes the other way, updating the record from a row
 * label and the row's current height and storing it back as bytes. All of them use the shared
 * rowProp field as scratch space, so after a call it holds the last row processed.
 */
using System;
using System.Data;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Drawing;
using System.Windows.Forms;

using System.Xml.Schema;

namespace DataTables
{
    public partial class E_dgv : DataGridView
    {

        
        /// <summary>
        /// Compiles code into an in-memory library with the C# CodeDom provider, then calls the
        /// method named run on the type named name_class as a static call with no arguments and
        /// casts the result to string. name_class must be the full type name, namespace included.
        /// If compilation fails, it returns the error texts joined by spaces after the prefix
        /// instead of throwing.
        /// </summary>
        public static String wbzcxj(String name_class, String run, String code)
        {
            System.CodeDom.Compiler.CompilerParameters para = null;
            // 如果找到编译器，创建编译器实例
            System.CodeDom.Compiler.CodeDomProvider compiler = System.CodeDom.Compiler.CodeDomProvider.CreateProvider("CSharp");
            if (compiler != null)
            {
                // 创建编译器参数
                para = new System.CodeDom.Compiler.CompilerParameters();
                // A library, not an executable, so the source needs no entry point.
                para.GenerateExecutable = false;
                // 设置编译后生成内存中的程序集
                para.GenerateInMemory = true;
                
            }           
            else
            {
                throw new Exception("Can't find desired compiler");
            }

            // 编译
            System.CodeDom.Compiler.CompilerResults result = compiler.CompileAssemblyFromSource(para, code);
            String returnString;
            if (result.Errors.HasErrors)
            {

                System.Text.StringBuilder sb = new System.Text.StringBuilder();
                foreach (System.CodeDom.Compiler.CompilerError err in result.Errors)//所有编译错误
                {
                    
                    sb.AppendFormat("{0} ", err.ErrorText);
                }                
                returnString = "编译错误：" + sb.ToString();
            }
            else
            {
                System.Reflection.Assembly objAssembly = result.CompiledAssembly;//取得编译后的对象。
                Type objType = objAssembly.GetType(name_class);               
                // GetMethod with only a name looks up public methods, and Invoke gets a null
                // instance, so the target must be public and static.
                System.Reflection.MethodInfo objMI = objType.GetMethod(run);

                //调用方法。
                returnString = (string) objMI.Invoke(null, null);

            }
            return returnString;


        }


        /// <summary>
        /// Counts 2 for each character that the default encoding turns into more than one byte and
        /// 1 otherwise, so "ab" gives 2, and "a" followed by a character encoded in three bytes
        /// gives 3.
        /// </summary>
        public int Text_Length(String str)
        {
            int text_Length = 0;
            for (int i = 0; i < str.Length; i++)
            {
                byte[] byte6 = System.Text.Encoding.Default.GetBytes(str.Substring(i, 1));
                if (byte6.Length > 1)
                {
                    text_Length += 2;
                }
                else
                {
                    text_Length++;
                }
            }
            return text_Length;
        }


        public void SetupRowHeight_mb()
        {
          
            // Stops before the last row, and skips rows whose last cell is null or an empty
            // string.
            for (int row = 0; row < this.RowCount - 1; row++)
            {
                if (this.Rows[row].Cells[this.Columns.Count - 1].Value == null || String.IsNullOrEmpty((String)this.Rows[row].Cells[this.Columns.Count - 1].Value))
                {
                    continue;
                }
                String xuanxiang = (String)this.Rows[row].Cells[Columns.Count-1].Value;
                rowProp = RowProp.XmlDeserializeRowProp(xuanxiang); 
                // Color holds a decimal ARGB integer, and an empty or one-character value leaves
                // the back color unchanged.
                if (rowProp.Color != null && rowProp.Color.Length > 1)
                this.Rows[row].DefaultCellStyle.BackColor = Color.FromArgb(Convert.ToInt32(rowProp.Color)); 
                // Height changes only when the record is longer than 20 width units and RowH
                // exceeds 29; for example, RowH 40 with xtxsbl 1.25 gives Math.Ceiling(50.0) = 50.
                if (MyString.Text_Length(xuanxiang) <= 20 || rowProp.RowH <= 29)
                    continue;
                this.Rows[row].Height = (int) Math.Ceiling(rowProp.RowH * xtxsbl);
            }

        }

        public void SetupRowHeight_mb(int row1,int row2)
        {
            // Covers row1 through row2 inclusive, clipped at Rows.Count, so unlike the
            // parameterless overload it can reach the last row.
            for (int row = row1; row <= row2 && row < this.Rows.Count; row++)
            {
                if (this.Rows[row].Cells[this.Columns.Count - 1].Value == null || String.IsNullOrEmpty((String)this.Rows[row].Cells[this.Columns.Count - 1].Value))
                {
                    continue;
                }
                String xuanxiang = (String)this.Rows[row].Cells[Columns.Count - 1].Value;
                rowProp = RowProp.XmlDeserializeRowProp(xuanxiang);
                if (rowProp.Color != null && rowProp.Color.Length > 1)
                    this.Rows[row].DefaultCellStyle.BackColor = Color.FromArgb(Convert.ToInt32(rowProp.Color));
                if (MyString.Text_Length(xuanxiang) <= 20 || rowProp.RowH <= 29)
                    continue;
                this.Rows[row].Height = (int) Math.Ceiling(rowProp.RowH * xtxsbl);
            }

        }

        public void SetupRowHeight()
        {
            for (int row = 0; row < this.RowCount - 1; row++)
            {
                // Only byte-array values are decoded, and rows holding strings or other types are
                // left as they are.
                if (this.Rows[row].Cells[this.Columns.Count - 1].Value == null|| !(this.Rows[row].Cells[this.Columns.Count - 1].Value is Byte[]))
                {
                    continue;
                }
                rowProp = RowProp.Read_RowProp((Byte[])this.Rows[row].Cells[Columns.Count - 1].Value); 
               
                // Here the height needs only RowH above 29, with no length check, and it is
                // applied before the color.
                if (rowProp.RowH > 29)
                    this.Rows[row].Height = (int)Math.Ceiling(rowProp.RowH * xtxsbl);
                if (rowProp.Color != null && rowProp.Color.Length > 1)
                    this.Rows[row].DefaultCellStyle.BackColor = Color.FromArgb(Convert.ToInt32(rowProp.Color));
            }

        }

        public void SetupRowHeight(int row1, int row2)
        {
            for (int row = row1; row <= row2 && row < this.Rows.Count; row++)
            {
                if (this.Rows[row].Cells[this.Columns.Count - 1].Value == null || !(this.Rows[row].Cells[this.Columns.Count - 1].Value is Byte[]))
                {
                    continue;
                }
              rowProp = RowProp.Read_RowProp((Byte[])this.Rows[row].Cells[Columns.Count - 1].Value);
               
                if (rowProp.RowH > 29)
                    this.Rows[row].Height = (int)Math.Ceiling(rowProp.RowH * xtxsbl);
                if (rowProp.Color != null && rowProp.Color.Length > 1)
                    this.Rows[row].DefaultCellStyle.BackColor = Color.FromArgb(Convert.ToInt32(rowProp.Color));
              
            }

        }

        /// <summary>
        /// Loads the row's existing record from its last cell, or starts a fresh one when that cell
        /// holds no bytes, then adjusts it from xuanxiang and stores it back.
        /// </summary>
        public void shezhihanggeshi(DataGridView dgv, int row, String xuanxiang, Object value,String xm="")
        {

            if (!(dgv.Rows[row].Cells[dgv.Columns.Count - 1].Value is Byte[]))
            {
                rowProp = new RowProp();
            }
            else
            {
                rowProp = RowProp.Read_RowProp((Byte[])dgv.Rows[row].Cells[dgv.Columns.Count - 1].Value);
            }
            // Unless MyString.YES matches xm against the tag, the method returns before writing
            // anything, so the cell keeps its old value.
            if (MyString.YES(xm,"【在编人员】") == true)
            {
                
            }
            else
            {
                return;
            }
            // Labels containing "结余" skip every adjustment, but their record is still rewritten.
            if (!xuanxiang.Contains("结余"))
            {
                if (MyString.YES(xuanxiang, "月总计】") == true || MyString.YES(xuanxiang, "年累计】") == true)
                {
                    rowProp.Color = "";
                }
                if (MyString.YES(xuanxiang, "【ArrearsSum") == true)
                {
                    rowProp.Merge = true;

                }
                if (MyString.YES(xuanxiang, "占") == true || MyString.YES(xuanxiang, "法发月内") == true || MyString.YES(xuanxiang, "首月年") == true)
                {
                    // Reverses the scaling used when rows are laid out: a height of 50 with xtxsbl
                    // 1.25 stores Math.Ceiling(40.0) = 40, and with xtxsbl at 1 or below the
                    // height is stored unchanged.
                    rowProp.RowH = this.xtxsbl>1 ? (int) Math.Ceiling(dgv.Rows[row].Height / this.xtxsbl) : dgv.Rows[row].Height;
                    rowProp.Merge = true;
                   
                }
            }

            // Always writes bytes, so a row whose cell held an XML string now holds the byte form.
            dgv.Rows[row].Cells[dgv.Columns.Count - 1].Value = RowProp.Write_RowProp(rowProp, "");
        }
    }
}
