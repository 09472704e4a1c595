/*
 * Edits drawing entities through the inherited wrapper methods. It removes repeated texts that lie
 * close together, moves selected entities onto two new layers by rotation, draws evenly spaced
 * cross lines for an upper and a lower ruler, and writes a rotated label at a segment's midpoint.
 * Every method overwrites the shared currentEntity field, so none of them can rely on the value
 * another left there.
 */
using System;
using System.Data;
using System.Drawing;
using ToCAD;
namespace Publics
{
    public partial class Acad : Methods
    {
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public int ShanChuChongDieWenZi()
        {
            int 次数 = 0;
            // One row per selected entity. "Handle" holds the trimmed text string rather than a
            // handle, and "n" keeps the original selection index so that sorting does not lose the
            // link back to the entity.
            DataTable 文字数据列表 = new DataTable();
            AddColumn(GetTableColumns(文字数据列表), "Handle", typeof(string));
            AddColumn(GetTableColumns(文字数据列表), "X", typeof(int));
            AddColumn(GetTableColumns(文字数据列表), "Y", typeof(int));
            AddColumn(GetTableColumns(文字数据列表), "n", typeof(int));
            ToCAD.SelectionSet ss = (ToCAD.SelectionSet)InvokeSelectionMethod("x", "");
            int count = GetSelectionCount(ss);
            DataRow row = null;//新文字数据
            for (int i = 0; i < count; i++)
            {
                currentEntity = (ToCAD.Entity)GetSelectionItem(ss, i);
                row = (DataRow)CreateRow(文字数据列表);//新文本行数据
                SetRowValue(row, "Handle", TrimText(GetTextString(currentEntity)));
                double[] insertionPoint = (double[])GetInsertionPoint(currentEntity);
                SetRowValue(row, "X", insertionPoint[0]);
                SetRowValue(row, "Y", insertionPoint[1]);
                SetRowValue(row, "n", i);
                AddRow(GetTableRows(文字数据列表), row);
            }
            // The height of the last entity read in the loop is cast to int before the integer
            // division, so height 5.7 gives 5 / 2 = 2. This single value is the tolerance for
            // every pair.
            int cx = (int)GetEntityHeight(currentEntity) / 2;//长宽值
            // Sorting by text puts equal strings next to each other, so only neighbouring rows
            // need to be compared.
            SetViewSort(GetDefaultView(文字数据列表), "Handle");
            DataTable newdt = (DataTable)ConvertViewToTable(GetDefaultView(文字数据列表));
            // Walks from the last row down to index 1, comparing each row with the one before it.
            // With three equal texts, each one is compared only with its neighbour.
            for (int aa = GetCollectionCount(GetTableRows(newdt)) - 1; aa > 0; aa--)
            {
                bool isRepeated = StaticStringEquals(GetRowValue(GetRowByIndex(GetTableRows(newdt), aa), "Handle").ToString(), GetRowValue(GetRowByIndex(GetTableRows(newdt), aa - 1), "Handle").ToString());
                if (!isRepeated)
                {
                    continue;
                }
                // Square of side 2*cx centred on the current row's point. With cx 2 and point
                // (100,50), it covers x 98..101 and y 48..51, because Rectangle.Contains excludes
                // the right and bottom edges. A neighbour at (101,51) counts as overlapping; one
                // at (102,50) does not.
                Rectangle 范围 = new Rectangle((int)GetRowValue(GetRowByIndex(GetTableRows(newdt), aa), "X") - cx, (int)GetRowValue(GetRowByIndex(GetTableRows(newdt), aa), "Y") - cx, cx * 2, cx * 2);
                bool 重叠 = 范围.Contains((int)GetRowValue(GetRowByIndex(GetTableRows(newdt), aa - 1), "X"), (int)GetRowValue(GetRowByIndex(GetTableRows(newdt), aa - 1), "Y"));//文本间是否重叠
                if (!重叠)
                {
                    continue;
                }
                // Deletes the later row's entity, looked up by its saved index, and keeps the
                // earlier one.
                DeleteEntity(GetSelectionItem(ss, (int)GetRowValue(GetRowByIndex(GetTableRows(newdt), aa), "n")));
                次数++;
            }
            return 次数;
        }

        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public void LayerSplit()
        {
            string PickSetting = "";

            ToCAD.SelectionSet ss;
            // Repeats until a layer name can be read from the named entity. Exceptions are
            // swallowed, so a missing entity just retries.
            do
            {
                try
                {
                    currentEntity = (ToCAD.Entity)GetEntityByName("Layer_Split_PickSetting");
                    PickSetting = GetEntityLayer(currentEntity).ToString();
                }
                catch
                {
                }
            }
            while (AreStringsEqual2(PickSetting, ""));
            PlayFile(StringTable.StringLookup.pIFxCpRCA9(12840));
            // The layer name read above is passed as the argument of the "LayerSplit" selection.
            ss = (ToCAD.SelectionSet)InvokeSelectionMethod("LayerSplit", PickSetting);
            if (ss == null)
            {
                return;
            }
            AddLayer("图层分割_直线", 2);
            AddLayer("图层分割_曲线", 3);
            for (int i = 0; i < GetSelectionCount(ss); i++)
            {
                currentEntity = (ToCAD.Entity)GetSelectionItem(ss, i);
                bool flag;
                // flag is true only for rotations from 1.5 to 1.571, a band containing π/2 ≈
                // 1.5708. Those entities go to the curve layer; for example, 0 or 1.6 goes to the
                // straight-line layer.
                if (GetRotation(currentEntity) < 1.5)
                {
                    flag = false;
                }
                else
                {
                    flag = !(GetRotation(currentEntity) > 1.571);
                }
                if (flag)
                {
                    SetEntityLayer(currentEntity, "图层分割_曲线");
                }
                else
                {
                    SetEntityLayer(currentEntity, "图层分割_直线");
                }
            }
        }

        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public void LingZhiZuoBuJin()
        {
            double[] 第一个点 = new double[3];
            double[] 第二个点 = new double[3];
            double[] LINJE = new double[6];
            string[] names = new string[2];
            names[0] = "上标尺";
            names[1] = "下标尺";
            // A reply below 10 is replaced by 35 below, so this offset is never smaller than 10.
            int 小于等于十个的列数 = PromptInputNumber("左边界为三角符，线条间的距离过小，无法容纳10个以上的列数，请重新输入一个小于10的列数，回车后，再用鼠标键选取一个三角形的基准点", 35);
            if (小于等于十个的列数 < 10)
            {
                小于等于十个的列数 = 35;
            }
            // Up to 99 rounds, each covering both rulers. Any exception thrown inside ends the
            // whole method, not just the current round.
            for (int count = 1; count < 100; count++)
            {
                try
                {
                    for (int i = 0; i < 2; i++)
                    {
                        第一个点 = ClickSelectPoint((string)ConcatThreeStrings("插入", names[i], "水尺的左上角点"));
                        第二个点 = ClickSelectPoint(第一个点, "");
                        double 宽度 = AbsoluteValue(第二个点[0] - 第一个点[0]);
                        double 高度 = AbsoluteValue(第二个点[1] - 第一个点[1]);
                        double 长度 = 0d;
                        bool 水平 = false;
                        // The ruler runs along the longer side of the picked box. A tie counts as
                        // vertical.
                        if (!(宽度 > 高度))
                        {
                            长度 = 高度;
                        }
                        else
                        {
                            长度 = 宽度;
                            水平 = true;
                        }
                        // An empty picked text falls back to asking the user. Otherwise the four
                        // global reference values are substituted into the pattern.
                        string 模式 = PickText((string)ConcatThreeStrings("宋体", names[i], "汉字"), GlobalSetup.sqhwzys);
                        if (!AreStringsEqual2(模式, ""))
                        {
                            模式 = ReplacePlaceholders(模式, GlobalSetup.FirstLevelRef, GlobalSetup.SecondLevelRef, GlobalSetup.ThirdLevelRef, GlobalSetup.FourthLevelRef);
                        }
                        else
                        {
                            模式 = PromptInputString(StringTable.StringLookup.pIFxCpRCA9(13042), StringTable.StringLookup.pIFxCpRCA9(13068));
                        }
                        float 几厘米 = ParseFloatValue(模式);
                        int 个数 = ParseMatchedNumber(模式);
                        // Spreads the lines over the length minus an offset at each end and one
                        // line value. With length 1000, offset 35, value 10 and count 5, spacing
                        // is (1000-70-10)/4 = 230.
                        double 间距 = (长度 - 小于等于十个的列数 * 2 - 几厘米) / (个数 - 1);
                        for (int j = 0; j < 个数; j++)
                        {
                            if (水平)
                            {
                                // Positions are offset + value/2 + spacing*j, so the example above
                                // gives 40, 270, 500, 730 and 960 from the first point. The last
                                // line sits at the same distance from the far end as the first
                                // does from the near end.
                                LINJE[0] = 第一个点[0] + (小于等于十个的列数 + 几厘米 / 2f + 间距 * j);
                                LINJE[1] = 第一个点[1] - 500d;
                                LINJE[2] = LINJE[0];
                                LINJE[3] = 第一个点[1];
                                LINJE[4] = LINJE[0];
                                LINJE[5] = 第一个点[1] + 500d;
                            }
                            else
                            {
                                LINJE[0] = 第一个点[0] - 500d;
                                LINJE[1] = 第一个点[1] + (小于等于十个的列数 + 几厘米 / 2f + 间距 * j);
                                LINJE[2] = 第一个点[0];
                                LINJE[3] = LINJE[1];
                                LINJE[4] = 第一个点[0] + 500d;
                                LINJE[5] = LINJE[1];
                            }
                            // i + 5 passes 5 for the upper ruler and 6 for the lower one.
                            DrawPolyLine("", LINJE, 几厘米, i + 5, -1f);
                        }
                    }
                }
                catch
                {
                    return;
                }
            }
        }
        /// <summary>
        /// 在两点的中点处绘制文字
        /// </summary>
        /// <param name="分类">文字内容</param>
        /// <param name="ininP">起始点数值</param>
        /// <param name="endP">结束点数值</param>
        /// <param name="baseAngle">文字高度</param>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        private void DrawMidpointLabel(string 分类, double[] ininP, double[] endP, double baseAngle)
        {
            double[] centerPoint = new double[3];
            double theta = GetAngleFromXAxis(ininP, endP);
            int count = GetStringLength(分类.ToString());
            centerPoint[0] = (ininP[0] + endP[0]) / 2d;
            centerPoint[1] = (ininP[1] + endP[1]) / 2d;
            // Shifts the midpoint along the segment's angle by amounts that scale with the text
            // height and character count. For height 10 and four characters, the two offsets are
            // 2.5 and 12.
            centerPoint = CalTranslatedPoint(centerPoint, theta, baseAngle * 0.25, count * baseAngle * 0.3);
            currentEntity = (ToCAD.Entity)CreateText(分类 ?? "", centerPoint, baseAngle);
            // Rotates about the shifted insertion point, so the text lines up with the segment
            // from (ininP) to (endP).
            RotateEntity(currentEntity, centerPoint, theta);
        }
    }
}
