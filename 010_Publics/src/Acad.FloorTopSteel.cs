/*
 * Reads one floor-top steel annotation from the drawing: the user picks a group of entities, and
 * the result describes their lines, frame and label. GetFloorTopTteelData drives the work.
 * FindPivotSegmentIndex classifies the first qualifying line as vertical, horizontal or oblique,
 * and only non-oblique groups go on. GetEntityCoordinates turns a polyline's bounding box into a
 * frame segment, and ReadEntityTextValues takes the label number from the first matching text.
 * These helpers share the CurrentLine, CurrentPolyline and currentEntity fields, and two of them
 * delete entities they consume, so the order of calls matters.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using ToCAD;
using System.Text.RegularExpressions;

using Publics;

namespace Publics
{
    public partial class Acad:Methods
    {        
        #region 获取从CAD中提取的楼层表


        /// <summary>
        /// 从CAD中选择构件，计算其方向、位置范围及标注数据
        /// </summary>
        /// <param name="color">指定构件图形的颜色</param>
        /// <param name="has_zdybh">自定义编号表</param>
        /// <returns>依次为：方向、直线起点坐标列表、多段线范围、位置代码、文字、标注结果</returns>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)] public ArrayList GetFloorTopTteelData(int wzmcd, int color, bool sfsc, string wzmpj, Hashtable has_zdybh, string lbx)
        {
            // The list stays empty if nothing is selected or no line matches, holds only the
            // direction 2 for an oblique group, and otherwise holds six items in the order given
            // in the summary.
            ArrayList result = new ArrayList();
            PlayFile(StringTable.StringLookup.pIFxCpRCA9(17486));
            ToCAD.SelectionSet entities = (ToCAD.SelectionSet)InvokeSelectionMethod(StringTable.StringLookup.pIFxCpRCA9(17504), lbx);
            int count = GetSelectionCount(entities);
            if (count <= 0)
            {
                return result;
            }

            // The direction also serves as an index into point arrays. For 0 the code reads X
            // coordinates, and for 1 it reads Y, across each line.
            int direction = FindPivotSegmentIndex(entities);
            if (direction == 2)
            {
                result.Add(direction);
                return result;
            }

            List<double> positions = new List<double>();
            for (int index = 0; index < count; index++)
            {
                if (!AreStringsEqual2(GetObjectName(GetSelectionItem(entities, index)), StringTable.StringLookup.pIFxCpRCA9(17580)))
                {
                    continue;
                }

                CurrentLine = (ToCAD.Entity)GetSelectionItem(entities, index);
                // Stores the cross-axis coordinate of each line's start point. For vertical lines
                // this is X, so the positions say where the parallel lines sit.
                positions.Add(((double[])GetStartPoint(CurrentLine))[direction]);
            }

            if (GetDoubleListCount(positions) == 0)
            {
                return result;
            }

            // After sorting, positions[0] and the last item are the outermost lines, and the
            // bounds below are built from them.
            SortDoubleList(positions);
            double[] range = GetEntityCoordinates(entities);
            int margin = 150;
            int positionCode;
            // An all-zero frame means GetEntityCoordinates found no polyline, and that case gets
            // code 10.
            if (range[0] != 0d || range[3] != 0d)
            {
                double lower = positions[0] - margin;
                double upper = positions[GetDoubleListCount(positions) - 1] + margin;
                double rangeStart = range[direction];
                double rangeEnd = range[2 + direction];

                // For example, lines at 1000 and 3000 give bounds of 850 and 3150. A frame from
                // 900 to 3000 gives 22, 900 to 4000 gives 21, and 500 to 3000 gives 12. Both ends
                // outside, or an end equal to a bound, falls through to 11.
                if (rangeStart > lower && rangeEnd < upper)
                {
                    positionCode = 22;
                }
                else if (rangeStart > lower && rangeEnd > upper)
                {
                    positionCode = 21;
                }
                else if (rangeStart < lower && rangeEnd < upper)
                {
                    positionCode = 12;
                }
                else
                {
                    positionCode = 11;
                }
            }
            else
            {
                positionCode = 10;
            }

            result.Add(direction);
            result.Add(positions);
            result.Add(range);
            string[] texts = ReadEntityTextValues(entities, color, wzmpj, has_zdybh);
            // CalculateLabelPlacement receives range and positionCode by ref. The code is added to
            // the result after this call, so it carries any value written back. The range was
            // added before the call, so a new array assigned through ref would not reach the
            // result.
            int[] labels = CalculateLabelPlacement(entities, ref range, direction, positions[0], ref positionCode, wzmcd, texts[1], color, sfsc);
            result.Add(positionCode);
            result.Add(texts[0]);
            result.Add(labels);
            return result;
        }
        #endregion

        /// <summary>
        /// 根据选择集中第一条直线判断方向：0 竖向，1 横向，2 斜向
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)] private int FindPivotSegmentIndex(ToCAD.SelectionSet entities)
        {
            // Stays 1 (horizontal) when no entity matches the name, and the caller then carries on
            // as if the lines were horizontal.
            int direction = 1;
            for (int index = 0; index < GetSelectionCount(entities); index++)
            {
                if (!AreStringsEqual2(GetObjectName(GetSelectionItem(entities, index)), StringTable.StringLookup.pIFxCpRCA9(17600)))
                {
                    continue;
                }

                CurrentLine = (ToCAD.Entity)GetSelectionItem(entities, index);
                double dx = AbsoluteValue(((double[])GetStartPoint(CurrentLine))[0] - ((double[])GetEndPoint(CurrentLine))[0]);
                double dy = AbsoluteValue(((double[])GetStartPoint(CurrentLine))[1] - ((double[])GetEndPoint(CurrentLine))[1]);

                // Only the first matching entity decides, using a 5-unit tolerance. From (0,0) to
                // (1000,3), dy is 3, so it stays 1. From (0,0) to (4,2000), dx is 4, so it gives
                // 0. From (0,0) to (1000,300), it gives 2.
                if (dx >= dy)
                {
                    if (dy > 5d)
                    {
                        direction = 2;
                    }
                }
                else
                {
                    direction = dx > 5d ? 2 : 0;
                }

                return direction;
            }

            return direction;
        }

        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)] private double[] GetEntityCoordinates(ToCAD.SelectionSet entities)
        {
            // Holds x1, y1, x2, y2. The values stay zero when no polyline matches, and the caller
            // relies on this.
            double[] coordinates = new double[4];
            for (int index = 0; index < GetSelectionCount(entities); index++)
            {
                if (!AreStringsEqual2(GetObjectName(GetSelectionItem(entities, index)), StringTable.StringLookup.pIFxCpRCA9(17620)))
                {
                    continue;
                }

                CurrentPolyline = (ToCAD.Entity)GetSelectionItem(entities, index);
                double[] box = (double[])GetBoundingBox2(CurrentPolyline);
                double[] minPoint = new double[2];
                minPoint[0] = box[0];
                minPoint[1] = box[1];
                double[] maxPoint = new double[2];
                maxPoint[0] = box[2];
                maxPoint[1] = box[3];

                double width = maxPoint[0] - minPoint[0];
                double height = maxPoint[1] - minPoint[1];
                // A wide box becomes a horizontal segment along its top edge, and any other box
                // becomes a vertical segment along its left edge.
                if (width > height)
                {
                    coordinates[0] = minPoint[0];
                    coordinates[1] = maxPoint[1];
                    coordinates[2] = maxPoint[0];
                    coordinates[3] = maxPoint[1];
                }
                else
                {
                    coordinates[0] = minPoint[0];
                    coordinates[1] = minPoint[1];
                    coordinates[2] = minPoint[0];
                    coordinates[3] = maxPoint[1];
                }

                // A polyline with 13 or more coordinate values is skipped, but its segment is kept
                // in coordinates unless a later polyline overwrites it. The first shorter polyline
                // is deleted and ends the search.
                if (((Array)GetCoordinates(CurrentPolyline)).Length >= 13)
                {
                    continue;
                }

                DeleteEntity(GetSelectionItem(entities, index));
                return coordinates;
            }

            return coordinates;
        }

        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)] private string[] ReadEntityTextValues(ToCAD.SelectionSet entities, int num, string sLeft, Hashtable has_zdybh)
        {
            // values[0] is the number that is returned, and values[1] is the extra part from the
            // custom numbering table that the caller passes on. Both start empty, so when no text
            // qualifies the caller gets two empty strings.
            string[] values = new string[2];
            values[0] = "";
            values[1] = "";

            for (int index = 0; index < GetSelectionCount(entities); index++)
            {
                // An exception anywhere in one entity's handling is swallowed, and the loop moves
                // on to the next entity.
                try
                {
                    bool isText = AreStringsEqual2(GetObjectName(GetSelectionItem(entities, index)), StringTable.StringLookup.pIFxCpRCA9(17648))
                        || AreStringsEqual2(GetObjectName(GetSelectionItem(entities, index)), StringTable.StringLookup.pIFxCpRCA9(17668));
                    if (!isText)
                    {
                        continue;
                    }

                    currentEntity = (ToCAD.Entity)GetSelectionItem(entities, index);
                    string text = (string)TrimText(GetTextString(currentEntity));

                    // A text qualifies if it contains either marker string or if IsNumeric returns
                    // less than 400. Other texts are skipped.
                    bool isLabel = StringContains(text, StringTable.StringLookup.pIFxCpRCA9(17690))
                        || StringContains(text, StringTable.StringLookup.pIFxCpRCA9(17696))
                        || IsNumeric(text) < 400;
                    if (!isLabel)
                    {
                        continue;
                    }

                    // Level placeholders are replaced with the four global level references before
                    // the pattern is tested.
                    values[0] = ReplacePlaceholders(text, GlobalSetup.FirstLevelRef, GlobalSetup.SecondLevelRef, GlobalSetup.ThirdLevelRef, GlobalSetup.FourthLevelRef);
                    string pattern = StringTable.StringLookup.pIFxCpRCA9(17702);

                    if (RegexIsMatch(values[0], pattern))
                    {
                        System.Text.RegularExpressions.Match match = (System.Text.RegularExpressions.Match)RegexMatch(values[0], pattern);
                        // Rebuilds the number from three named groups, with a fixed separator
                        // between the second and third.
                        values[0] = (string)ConcatFourStrings(
                            GetCaptureValue(GetGroupByName(GetMatchGroups(match), StringTable.StringLookup.pIFxCpRCA9(17866))),
                            GetCaptureValue(GetGroupByName(GetMatchGroups(match), StringTable.StringLookup.pIFxCpRCA9(17872))),
                            StringTable.StringLookup.pIFxCpRCA9(17878),
                            GetCaptureValue(GetGroupByName(GetMatchGroups(match), StringTable.StringLookup.pIFxCpRCA9(17884))));

                        // A rotation below 1 sends the text to one layer and any larger rotation
                        // to the other, and the entity is deleted just after.
                        if (GetRotation(currentEntity) < 1d)
                        {
                            SetEntityLayer(GetSelectionItem(entities, index), StringTable.StringLookup.pIFxCpRCA9(17890));
                        }
                        else
                        {
                            SetEntityLayer(GetSelectionItem(entities, index), StringTable.StringLookup.pIFxCpRCA9(17908));
                        }

                        DeleteEntity(GetSelectionItem(entities, index));
                    }
                    else if (values.Length > 0 && values.Length < 6)
                    {
                        try
                        {
                            // The raw trimmed text is the key into has_zdybh. The stored value is
                            // split on a space into the number and an optional second part.
                            string numbering = GetHashtableValue(has_zdybh, text).ToString();
                            char[] separator = new char[1];
                            separator[0] = ' ';
                            string[] parts = (string[])SplitText(numbering, separator);
                            values[0] = parts[0];
                            if (parts.Length > 1)
                            {
                                values[1] = parts[1];
                            }

                            DeleteEntity(GetSelectionItem(entities, index));
                        }
                        catch
                        {
                            // If the lookup or split throws, for example because the key is
                            // absent, the user is prompted, with sLeft as the default answer.
                            values[0] = PromptInputString((string)ConcatTwoStrings(StringTable.StringLookup.pIFxCpRCA9(17926), sLeft), sLeft);
                        }
                    }
                    else
                    {
                        values[0] = StringTable.StringLookup.pIFxCpRCA9(17974);
                    }

                    // Only the first qualifying text is used, and the method returns without
                    // looking at later entities.
                    return values;
                }
                catch
                {
                }
            }

            return values;
        }
    }
}
