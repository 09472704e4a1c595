/*
 * Reads a CAD selection of lines and texts and turns it into sorted grid positions and labels.
 * shuangxiangbanzhizuoxian and PickFloorData both sort line entities by direction. Near-vertical
 * lines give X positions and all others give Y positions. Each list is sorted, positions closer
 * than gldyxt are merged, and short lists are padded toward four entries. PickFloorData also reads
 * text entities for a number label and an area label, and can delete the entities it consumed.
 * SplitCommaPair splits the typed or looked-up labels. Both public methods overwrite the shared
 * CurrentLine member for each item, and they swallow all exceptions, returning whatever was built
 * so far.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Text.RegularExpressions;
using System.Speech.Recognition;
using System.Speech.Synthesis;
using System.Management;

using ToCAD;
using Publics;

namespace Publics
{
    /// <summary>
    /// CAD常用方法（CAD专用方法） 根据GIS方法设计
    /// </summary>
    public partial class Acad : Methods
    {
        /// <summary>
        /// 双线办制
        /// </summary>
        /// <param name="tc"></param>
        /// <param name="gldyxt">以下距顶这么多</param>
        /// <returns></returns>
       public ArrayList shuangxiangbanzhizuoxian(string tc, int gldyxt)
        {
            // Result list: on success it holds the vertical-line X list first, then the
            // horizontal-line Y list.
            ArrayList mjz = new ArrayList();
           // The empty catch also handles empty directions. If no vertical line was found, xz[0]
           // throws and an empty list is returned. If only yz is empty, the result holds just ZZB.
           try
           {
               List<double> xz = new List<double>();//方向X
               List<double> yz = new List<double>();//方向Y

               PlayFile(StringTable.StringLookup.pIFxCpRCA9(16994));
               // Selects entities through the looked-up selection method, filtered by the caller's
               // condition tc. A non-positive count returns the empty result before any line is
               // read.
               SelectionSet ss = (SelectionSet)InvokeSelectionMethod(StringTable.StringLookup.pIFxCpRCA9(17014), tc);
               int ssl = GetSelectionCount(ss);
               if (ssl <= 0)
               {
                   return mjz;
               }
               PlayFile(StringTable.StringLookup.pIFxCpRCA9(17026));
               for (int ssli = 0; ssli < ssl; ssli++)
               {
                   // Only items whose object name equals the looked-up name are read as lines.
                   // Every other item in the selection is ignored.
                   if ((string)GetObjectName(GetSelectionItem(ss, ssli)) == StringTable.StringLookup.pIFxCpRCA9(17038))
                   {
                       // CurrentLine is a shared member, so after the loop it still refers to the
                       // last matching line.
                       CurrentLine = (Entity)GetSelectionItem(ss, ssli);
                       // Folds an angle above π back by π, so a line and its reverse give the same
                       // direction in [0, π].
                       double thita = GetAngle(CurrentLine) > Math.PI ? GetAngle(CurrentLine) - Math.PI : GetAngle(CurrentLine);
                       // The 1.5–1.6 rad window brackets π/2, so only near-vertical lines give an
                       // X position. Any other angle, including steep but not vertical ones, gives
                       // a Y position.
                       if (thita > 1.5 && thita < 1.6)
                       {
                           xz.Add(((double[])GetStartPoint(CurrentLine))[0]);
                       }
                       else
                       {
                           yz.Add(((double[])GetStartPoint(CurrentLine))[1]);
                       }
                   }
               }
               // The merge below compares each value only with the last kept one, so the lists
               // must be sorted ascending first.
               xz.Sort();
               yz.Sort();

               #region 竖向双线

               List<double> ZZB = new List<double>();
               // Keeps a position only if it lies more than gldyxt above the last kept one. With
               // gldyxt 50, [0, 30, 80, 200] becomes [0, 80, 200].
               ZZB.Add(xz[0]);
               for (int x = 1; x < xz.Count; x++)
               {
                   if (xz[x] > ZZB[ZZB.Count - 1] + gldyxt)
                   {
                       ZZB.Add(xz[x]);
                   }
               }
               // Padding applies only to two or three positions. A single position, or four or
               // more, is returned unchanged.
               if (ZZB.Count < 4 && ZZB.Count > 1)
               {
                   // With two lines more than 300 apart, add one position 100 inside each end,
                   // e.g. [0, 1000] becomes [0, 100, 900, 1000]. If the gap is 300 or less, the
                   // two positions are kept as they are.
                   if (ZZB.Count == 2 && ZZB[1] - ZZB[0] > 300)
                   {
                       // Both inserts go to index 1. The first pushes the far end to index 2, and
                       // the second then slots in before it, so the list stays ascending.
                       ZZB.Insert(1, ZZB[1] - 100);
                       ZZB.Insert(1, ZZB[0] + 100);
                   }
                   else if (ZZB.Count == 3)
                   {
                       // Adds a position 100 inside the wider of the two gaps. [0, 1000, 1200]
                       // becomes [0, 100, 1000, 1200], and [0, 200, 1200] becomes [0, 200, 1100,
                       // 1200].
                       if (ZZB[1] - ZZB[0] > ZZB[2] - ZZB[1])
                       {
                           ZZB.Insert(1, ZZB[0] + 100);
                       }
                       else
                       {
                           ZZB.Insert(2, ZZB[2] - 100);
                       }
                   }
               }
               mjz.Add(ZZB);

               #endregion

               #region 横向双线

               // The Y positions go through the same merge and padding as the X positions.
               List<double> KNB = new List<double>();
               KNB.Add(yz[0]);
               for (int x = 1; x < yz.Count; x++)
               {
                   if (yz[x] > KNB[KNB.Count - 1] + gldyxt)
                   {
                       KNB.Add(yz[x]);
                   }
               }
               if (KNB.Count < 4 && KNB.Count > 1)
               {
                   if (KNB.Count == 2 && KNB[1] - KNB[0] > 300)
                   {
                       KNB.Insert(1, KNB[1] - 100);
                       KNB.Insert(1, KNB[0] + 100);
                   }
                   else if (KNB.Count == 3)
                   {
                       if (KNB[1] - KNB[0] > KNB[2] - KNB[1])
                       {
                           KNB.Insert(1, KNB[0] + 100);
                       }
                       else
                       {
                           KNB.Insert(2, KNB[2] - 100);
                       }
                   }
               }
               mjz.Add(KNB);

               #endregion
           }
           catch { }
            return mjz;
        }

        
       /// <summary>
       /// 批量获取楼层下标
       /// </summary>
       /// <param name="tc">查询条件 所有楼层的条件</param>
       /// <param name="wzmpj">顺序楼层的文字名称模板 wza|wzb|wzc 在画文字的时候要排列好顺序 从大到小 wza最大</param>
       /// <param name="has_zdybh">之前确定的自定义编号 用自定义编号和图号结合取值 如果不相同的话用条件去取</param>
       /// <param name="gldyxt">统计的线之间距上一根线多大算</param>
       /// <param name="sfsc">是否删除</param>
       /// <returns></returns>
       public ArrayList PickFloorData(string tc, string wzmpj, Hashtable has_zdybh, int gldyxt, bool sfsc)
       {
           // Result order on success: X list, Y list, number label, area label.
           ArrayList mjz = new ArrayList();

           // If no vertical line is found, mjz_z[0] throws and an empty list is returned. The two
           // labels are appended only after both lists are built.
           try
           {
               List<double> mjz_z = new List<double>();//横轴 对应文字的大名称
               List<double> mjz_zy = new List<double>();
               // Both labels stay empty unless a text entity supplies them.
               string wzbh_mjzh = "";
               string wzbh_mjm = "";

               #region 获取面积
               PlayFile(StringTable.StringLookup.pIFxCpRCA9(17058));
               // One selection holds the lines and the texts. Items are handled in selection
               // order, which decides which text becomes the number label.
               SelectionSet ss = (SelectionSet)InvokeSelectionMethod(StringTable.StringLookup.pIFxCpRCA9(17078), tc);
               int ss_l = GetSelectionCount(ss);
               if (ss_l > 0)
               {
                   PlayFile(StringTable.StringLookup.pIFxCpRCA9(17134));
                   for (int i = 0; i < ss_l; i++)
                   {
                       if ((string)GetObjectName(GetSelectionItem(ss, i)) == StringTable.StringLookup.pIFxCpRCA9(17146))
                       {
                           // Items with this first name give no data. They are only removed, and
                           // only when sfsc is true.
                           if (sfsc) DeleteEntity(GetSelectionItem(ss, i));
                       }
                       else if (((string)GetObjectName(GetSelectionItem(ss, i)) == StringTable.StringLookup.pIFxCpRCA9(17174)) || ((string)GetObjectName(GetSelectionItem(ss, i)) == StringTable.StringLookup.pIFxCpRCA9(17194)))
                       {
                           #region 获取编号
                           // currentEntity is a shared member overwritten for each text item.
                           currentEntity = (Entity)GetSelectionItem(ss, i);
                           string wzzf = ((string)GetTextString(currentEntity)).Trim();

                           // Placeholders are replaced with the four GlobalSetup references before
                           // the pattern is tested.
                           wzzf = ReplacePlaceholders(wzzf, GlobalSetup.FirstLevelRef, GlobalSetup.SecondLevelRef, GlobalSetup.ThirdLevelRef, GlobalSetup.FourthLevelRef);
                           string wzmu = StringTable.StringLookup.pIFxCpRCA9(17216);

                           if (Regex.IsMatch(wzzf, wzmu))
                           {
                               Match thisM = Regex.Match(wzzf, wzmu);
                               // The label is rebuilt from three named groups, with a fixed
                               // looked-up separator between the second and third.
                               wzzf = thisM.Groups[StringTable.StringLookup.pIFxCpRCA9(17380)].Value + thisM.Groups[StringTable.StringLookup.pIFxCpRCA9(17386)].Value + StringTable.StringLookup.pIFxCpRCA9(17392) + thisM.Groups[StringTable.StringLookup.pIFxCpRCA9(17398)].Value;

                               // A rotation below 0.785 or above 5.5 rad is within roughly π/4 of
                               // zero. The first such text becomes the number label and later ones
                               // become the area label. Text at any other rotation always becomes
                               // the area label. Later texts overwrite earlier ones.
                               if (GetRotation(currentEntity) < 0.785 || GetRotation(currentEntity) > 5.5)
                                   if (wzbh_mjzh == "") wzbh_mjzh = wzzf;
                                   else wzbh_mjm = wzzf;
                               else wzbh_mjm = wzzf;
                               // Only texts matching the pattern are deleted. Texts resolved
                               // through the table or the prompt stay in the drawing.
                               if (sfsc) DeleteEntity(GetSelectionItem(ss, i));
                           }
                           else
                           {
                               try
                               {
                                   // A missing key makes the Hashtable indexer return null.
                                   // ToString then throws, and the catch asks the user instead.
                                   wzzf = (has_zdybh[wzzf]).ToString();
                               }
                               catch
                               {
                                   // The prompt offers wzmpj as its default answer.
                                   wzzf = PromptInputString(
                                        StringTable.StringLookup.pIFxCpRCA9(17404) + wzmpj + StringTable.StringLookup.pIFxCpRCA9(17450),
                                        wzmpj);
                               }
                               // Both labels are overwritten, even if earlier texts had set them.
                               string[] wzzfz = SplitCommaPair(wzzf);
                               wzbh_mjzh = wzzfz[0];
                               wzbh_mjm = wzzfz[1];
                           }
                           #endregion
                       }
                       else if ((string)GetObjectName(GetSelectionItem(ss, i)) == StringTable.StringLookup.pIFxCpRCA9(17466))
                       {
                           // Lines are classified as in shuangxiangbanzhizuoxian: near-vertical
                           // ones give X, all others give Y.
                           CurrentLine = (Entity)GetSelectionItem(ss, i);
                           double thita = GetAngle(CurrentLine) > Math.PI ? GetAngle(CurrentLine) - Math.PI : GetAngle(CurrentLine);
                           if (thita > 1.5 && thita < 1.6)
                           {
                               mjz_z.Add(((double[])GetStartPoint(CurrentLine))[0]);//横轴
                           }
                           else
                           {
                               mjz_zy.Add(((double[])GetStartPoint(CurrentLine))[1]);
                           }
                       }
                   }
               }
               #endregion


               #region 计算楼层相对横坐标（ZBXZY）


               // The lists are sorted here because the merge below needs ascending order.
               mjz_z.Sort();
               mjz_zy.Sort();


               List<double> ZBXZY = new List<double>();//ZBXZY z方向下标引 Axes 轴方向 Z对应于X 竖排列 Axes-X


               // The same merge rule applies: keep a value only if it exceeds the last kept one by
               // more than gldyxt.
               ZBXZY.Add(mjz_z[0]);
               for (int i = 1; i < mjz_z.Count; i++)
               {
                   if (mjz_z[i] > ZBXZY[ZBXZY.Count - 1] + gldyxt)
                   {
                       ZBXZY.Add(mjz_z[i]);
                   }
               }
               // Same padding as in shuangxiangbanzhizuoxian. The two-position case with a gap of
               // 300 or less is kept as is here too.
               if (ZBXZY.Count < 4 && ZBXZY.Count > 1)
               {
                   if (ZBXZY.Count == 2 && ZBXZY[1] - ZBXZY[0] > 300)
                   {
                       ZBXZY.Insert(1, ZBXZY[1] - 100);
                       ZBXZY.Insert(1, ZBXZY[0] + 100);
                   }
                   else if (ZBXZY.Count == 3)
                   {
                       if (ZBXZY[1] - ZBXZY[0] > ZBXZY[2] - ZBXZY[1])
                       {
                           ZBXZY.Insert(1, ZBXZY[0] + 100);
                       }
                       else
                       {
                           ZBXZY.Insert(2, ZBXZY[2] - 100);
                       }
                   }
               }
               mjz.Add(ZBXZY);



               List<double> ZBXZZ = new List<double>();
               // If mjz_zy is empty this throws. The result then holds only the X list and no
               // labels.
               ZBXZZ.Add(mjz_zy[0]);

               for (int i = 1; i < mjz_zy.Count; i++)
               {
                   if (mjz_zy[i] > ZBXZZ[ZBXZZ.Count - 1] + gldyxt)
                   {
                       ZBXZZ.Add(mjz_zy[i]);
                   }
               }
               if (ZBXZZ.Count < 4 && ZBXZZ.Count > 1)
               {
                   if (ZBXZZ.Count == 2 && ZBXZZ[1] - ZBXZZ[0] > 300)
                   {
                       ZBXZZ.Insert(1, ZBXZZ[1] - 100);
                       ZBXZZ.Insert(1, ZBXZZ[0] + 100);
                   }
                   else if (ZBXZZ.Count == 3)
                   {
                       if (ZBXZZ[1] - ZBXZZ[0] > ZBXZZ[2] - ZBXZZ[1])
                       {
                           ZBXZZ.Insert(1, ZBXZZ[0] + 100);
                       }
                       else
                       {
                           ZBXZZ.Insert(2, ZBXZZ[2] - 100);
                       }
                   }
               }
               mjz.Add(ZBXZZ);
               #endregion


               //横向标注编号
               mjz.Add(wzbh_mjzh);
               //横向标注面积
               mjz.Add(wzbh_mjm);

           }
           catch { }
           // On failure this returns whatever was added to mjz before the exception.
           return mjz;
       }
        /// <summary>
        /// 拆分房间编号和面积
        /// </summary>
        /// <param name="fjzz">房间信息集</param>
        /// <returns></returns>
       private string[] SplitCommaPair(string fjzz)
        {
            // The result always has two entries. "a,b,c" gives ["a","b"], "a" gives ["a","a"], and
            // an empty string gives ["",""]. A null argument throws at Split.
            string[] returns = null;
            string[] lx = fjzz.Split(',');
            if (lx.Length > 1)
            {
                returns = new string[2];
                returns[0] = lx[0];
                returns[1] = lx[1];
            }
            else
            {
                returns = new string[2];
                returns[0] = lx[0];
                returns[1] = lx[0];
            }
            return returns;
        }

    }
}
