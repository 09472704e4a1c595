/*
 * Rebuilds a DataGridView summary in place. zaihuizong reads the grid into pairs of a group label
 * and a DataTable, clears the grid and refills it group by group, adding a styled header row for
 * each non-empty label. Substrings of xuanxiang choose how each group's rows are added and which
 * final passes run. Row placement relies on the grid's trailing new-row placeholder.
 */
using System;
using System.Collections.Generic;
using System.Collections;
using System.Data;
using System.Linq;
using System.Windows.Forms;
using System.Windows.Forms.VisualStyles;
using System.Data.SqlClient;
using System.Web;
using System.Security.Cryptography;
using System.Data.Odbc;
using System.Data.OleDb;
using System.IO.Compression;
using Publics;
using System.Drawing.Drawing2D;

namespace DataTables
{
   public partial class MingXiBiao:E_dgv
   {
       /// <summary>
       /// Appends one grid row per source row. An exception on a row is reported with its 1-based
       /// number (source row 0 shows as 1), and the loop then carries on with the next row.
       /// </summary>
       private void SetTableStyle(DataTable source, DataGridView dgv)
       {
           int i;
           bool hasByteRow;
           int j;
           int rowIndex;
           
           for (i = 0; i < source.Rows.Count; i++)
            {
             try
             {
           
             dgv.Rows.Add();
             
             // The grid keeps its new-row placeholder last, so the row just added is at RowCount -
             // 2.
             rowIndex = dgv.RowCount - 2;
             
             hasByteRow = source.Rows[i][nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(27254)] is byte[];
             
               if (hasByteRow)
               {
                  rowProp = RowProp.Read_RowProp((byte[])source.Rows[i][nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(27280)]);

                   // Row height is RowH scaled by TableSetup.Lb_hg and EssInfo.xtxsbl, then
                   // rounded up; for example 1.5 × 20 × 1.0 gives 30.
                   dgv.Rows[rowIndex].Updata_DataGridViewRowSTEP2Only(Convert.ToInt32(Math.Ceiling(rowProp.RowH*TableSetup.Lb_hg * Publics.EssInfo.xtxsbl)), 1);
               }
                   
            // Cells are filled by position, and the last source column is never copied.
            for (j = 0; j < source.Columns.Count - 1; j++)
             {
                dgv.Rows[rowIndex].Cells[j].Value = source.Rows[i][j] ;
             }
             
             dgv[nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(27306), rowIndex].Value = "";
             }
             
               catch (Exception ex)
             {
   MessageBox.Show(((i + 1).ToString() + "行：" + ex.Message), "提示", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
             }
            }
       }
       
       
       private void MergeSameData(DataGridView dataGridView2)
       {
      // Stops before the last grid row, which is the new-row placeholder.
      for (int i = 0; i < (dataGridView2.RowCount - 1); i++)
      {
          string[] strcomp=null;
          
          HashSet<string> hashcomp=null;

          // Rows whose checked cell is empty are left as they are.
          if (dataGridView2[nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(27358), i].Value.ToString() == "")
              continue;

		strcomp = dataGridView2[nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(27394), i].Value.ToString().Split(new char[]{','});
		hashcomp=new HashSet<string>();
			for (int j = 0; j < strcomp.Length; j++)
			{
			  if (strcomp[j] != "")
					hashcomp.Add(strcomp[j]);
			}
			// Empty pieces and duplicates are dropped, and the rest are joined with no separator,
			// so "A,B,,A" is written back as A and B run together.
			dataGridView2[nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(27430), i].Value=string.Join("",hashcomp );
      }
       }
       
        /// <summary>
        /// 帐汇总表
        /// </summary>
       public void zaihuizong(DataGridView dgv2,string xuanxiang)
       {
           ArrayList baseDataList;
           
           bool nodegjz = false;
           
           int i;
           
           // Needs at least one real row besides the placeholder.
           if (dgv2.RowCount < 2)
               return;
           
           baseDataList = null;
           
           // baseDataList holds pairs: each even index is a group label and the following odd
           // index is that group's DataTable. Without Ykhfghz there is a single unlabeled pair
           // covering the whole grid.
           if (TableSetup.Ykhfghz == true)
           {
               baseDataList = hzlb_DataGridViewToArrayList(dgv2);
           }
           else
           {
               baseDataList = new ArrayList();
               baseDataList.Add("");
               baseDataList.Add(hzlb_DataGridViewToDataTable(dgv2));
           }
           
           if (baseDataList.Count > 0)
           {
               // The source rows are already captured in baseDataList, so the grid can be emptied
               // before it is refilled.
               if (dgv2.RowCount > 1)
                   dgv2.Rows.Clear();
               
               nodegjz = true;
           }
           
           for (i = 0; i < baseDataList.Count; i += 2)
           {
               if ((string)baseDataList[i] != "")
               {
                   dgv2.Rows.Add();
                   
                   shezhihanggeshi(dgv2, dgv2.RowCount - 2, "制表人：", TableSetup.Hsx_ztdx, "");
                   
                   dgv2[nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(27486), dgv2.RowCount - 2].Value = baseDataList[i].ToString();
               }
               
               // Each group is added through the three-argument MergeSameData or through
               // PrepareMergeTable and SetTableStyle. If neither option is present, only its label
               // row is added.
               if (xuanxiang.Contains(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(27510)))
               {
                   MergeSameData((DataTable)baseDataList[i + 1], dgv2, nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(27520));
               }
               else if (xuanxiang.Contains(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(27530)))
               {
                   SetTableStyle(PrepareMergeTable((DataTable)baseDataList[i + 1]), dgv2);
               }
           }
           
           // Only an empty baseDataList reaches this return, and the grid is then left untouched.
           if (!nodegjz)
               return;
           
           if (xuanxiang.Contains(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(27542)))
           {
               for (i = 0; i < dgv2.RowCount - 1; i++)
               {
                   if (dgv2[nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(27554), i].Value.ToString() != "")
                   {
                       dgv2[nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(27568), i].Tag = dgv2[nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(27584), i].Value;
                   }
               }
           }
           
           // These passes run once, after every group has been added.
           Number_Weight(dgv2);
           
           jisuangjietou(dgv2);
           
           if (xuanxiang.Contains(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(27598)))
           {
                FenGeHeJi(dgv2, "合计");
           }
       }
   }
}
