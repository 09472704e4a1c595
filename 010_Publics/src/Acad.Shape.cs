/*
 * Collects geometry and annotation from two interactive selections in the drawing and returns them
 * packed in an ArrayList. The first selection is scanned for two-point entities and polylines. It
 * gathers x,y coordinates, polyline turn angles, segment lengths and an angle score, plus a
 * thickness string from the first polyline whose width and thickness fall in set ranges. If no
 * such polyline is found, text entities in the same selection are read as well. A second
 * selection, made only when the first was not empty, is sorted by regex into a title, one captured
 * value and the remaining text, and GetTurnAngle supplies the angle at each polyline vertex.
 */
using System;
using System.Collections.Generic;
using System.Text.RegularExpressions;
using System.IO.Ports;
using System.Media;
using System.Speech.Synthesis;

using System.Windows.Forms;
using System.Collections;

using System.Windows;
namespace Publics
{
    public partial class Acad : Publics.Methods
    {

        /// <summary>
        /// 拾取直线与多段线，采集顶点坐标、转角、线段长度，并读取文字对象的信息
        /// </summary>
        /// <param name="height">为0时使用另一种文字匹配规则</param>
        /// <param name="num">原样附加在返回结果末尾</param>
        /// <param name="color">设置拾取到的对象的颜色</param>
        /// <returns>返回ArrayList：顶点集合, 插入点集合, 长度集合, 文字高度, 角度集合, 转角权重, height, 标题, 匹配值, 其余文字, 厚度, 提示, num</returns>
        public ArrayList PickShape_Info(int height, int num, int color)
        {
            ArrayList result = new ArrayList();
            List<double[]> CornersCol = new List<double[]>();
            List<double[]> insertCol = new List<double[]>();
            List<string> lengthCol = new List<string>();
            double textHeight = 0d;
            List<int[]> angleArrCol = new List<int[]>();
            // Score summed over every polyline vertex in the selection whose bend from straight
            // falls in one of two bands below.
            float angleWeight = 0f;
            string thicknessStr = "";
            // Set by the first polyline that passes the width and thickness test; once true, later
            // polylines are not tested and the text scan is skipped.
            bool hasThickness = false;

            // 第一次选择：线与多段线
            PlayFile(StringTable.StringLookup.pIFxCpRCA9(22986));
            ToCAD.SelectionSet sset = (ToCAD.SelectionSet)InvokeSelectionMethod(StringTable.StringLookup.pIFxCpRCA9(23000), "");
            // This count bounds both entity loops below, and a count of zero skips the second
            // selection entirely.
            int selectObjCount = GetSelectionCount(sset);
            double[] CornerArr, tmpArr;
            int[] intAngleArr;
            double[] P1, P2, P3;
            int l0, t;
            double theta_r, devAngle, dx, dy, segLen;
            ToCAD.Entity ent;

            for (int i = 0; i < selectObjCount; i++)
            {
                // Two-point entities store four values x1,y1,x2,y2 in CornersCol but add nothing
                // to angleArrCol or lengthCol and are not recolored, so angleArrCol indices match
                // CornersCol only when no such entity is picked.
                if (AreStringsEqual2(GetObjectName(GetSelectionItem(sset, i)), StringTable.StringLookup.pIFxCpRCA9(23044)))
                {
                    // 直线：记录起点与终点
                    CurrentLine = (ToCAD.Entity)GetSelectionItem(sset, i);
                    double[] lineArr = new double[4];
                    lineArr[0] = ((double[])GetStartPoint(CurrentLine))[0];
                    lineArr[1] = ((double[])GetStartPoint(CurrentLine))[1];
                    lineArr[2] = ((double[])GetEndPoint(CurrentLine))[0];
                    lineArr[3] = ((double[])GetEndPoint(CurrentLine))[1];
                    CornerArr = lineArr;
                    CornersCol.Add(CornerArr);
                }
                else if (AreStringsEqual2(GetObjectName(GetSelectionItem(sset, i)), StringTable.StringLookup.pIFxCpRCA9(23064)))
                {
                    // 多段线
                    ent = (ToCAD.Entity)GetSelectionItem(sset, i);
                    try
                    {
                        // Width must lie strictly between 20 and 30 and thickness strictly between
                        // 999 and 99999; the thickness is rounded to 0 digits and kept as text.
                        // Any exception from these getters is swallowed and leaves hasThickness
                        // false.
                        if (!hasThickness && GetConstantWidth(ent) > 20d && GetConstantWidth(ent) < 30d
                            && GetThickness(ent) > 999d && GetThickness(ent) < 99999d)
                        {
                            thicknessStr = (string)ConcatObject(RoundDigits(GetThickness(ent), 0));
                            hasThickness = true;
                        }
                    }
                    catch
                    {
                    }

                    CornerArr = null;
                    if (!IsClosed(ent))
                    {
                        CornerArr = (double[])GetCoordinates(ent);
                    }
                    else
                    {
                        // 闭合多段线补上首点
                        tmpArr = (double[])GetCoordinates(ent);
                        // The first x,y pair is appended so the closing edge is measured: a closed
                        // square's 8 values become 10, giving 4 segment lengths instead of 3.
                        CornerArr = new double[tmpArr.Length + 2];
                        CopyArrayTo(tmpArr, CornerArr, 0);
                        CornerArr[tmpArr.Length] = tmpArr[0];
                        CornerArr[tmpArr.Length + 1] = tmpArr[1];
                    }
                    CornersCol.Add(CornerArr);

                    // 计算每个顶点的转角
                    intAngleArr = null;
                    // A turn needs at least three points (six values), and each window of three
                    // consecutive points gives one angle, so L values yield (L-4)/2 angles. The
                    // 10-value closed square gives 3, with no angle at its start vertex.
                    if (CornerArr.Length > 5)
                    {
                        intAngleArr = new int[(CornerArr.Length - 4) / 2];
                        P1 = new double[3];
                        P2 = new double[3];
                        P3 = new double[3];
                        l0 = 0;
                        for (t = 0; t < CornerArr.Length - 5; t += 2)
                        {
                            P1[0] = CornerArr[t];
                            P1[1] = CornerArr[t + 1];
                            P2[0] = CornerArr[t + 2];
                            P2[1] = CornerArr[t + 3];
                            P3[0] = CornerArr[t + 4];
                            P3[1] = CornerArr[t + 5];

                            theta_r = GetTurnAngle(GetAngleFromXAxis(P1, P2), GetAngleFromXAxis(P2, P3));
                            // theta_r is π for collinear segments, so devAngle is the bend away
                            // from straight. A bend of about 22.5° to 67.5° adds 0.5, one from
                            // 67.5° up to 90° adds 2, and any other bend adds nothing.
                            devAngle = AbsoluteValue(theta_r - 3.14159);
                            if (devAngle > 0.393 && devAngle < 1.178)
                            {
                                angleWeight += 0.5f;
                            }
                            else if (devAngle >= 1.178 && devAngle < 1.571)
                            {
                                angleWeight += 2f;
                            }

                            // Converted to degrees before the ceiling call; a right-angle corner
                            // has theta_r = π/2, i.e. 90 going into it.
                            intAngleArr[l0] = ceiling(theta_r / Math.PI * 180d, 5);
                            l0++;
                        }
                    }
                    // A polyline with fewer than three points adds a null entry, so readers of
                    // angleArrCol must allow null.
                    angleArrCol.Add(intAngleArr);

                    // 计算每段长度
                    for (t = 0; t < CornerArr.Length - 3; t += 2)
                    {
                        // Each consecutive pair of points yields one straight-line length, stored
                        // as text.
                        dx = AbsoluteValue(CornerArr[t + 2] - CornerArr[t]);
                        dy = AbsoluteValue(CornerArr[t + 3] - CornerArr[t + 1]);
                        segLen = SquareRoot(dx * dx + dy * dy);
                        lengthCol.Add((string)ConcatObject(ceiling(segLen, 5)));
                    }

                    SetEntityColor(GetSelectionItem(sset, i), color);
                }
            }

            // 未找到厚度时读取文字对象
            if (!hasThickness)
            {
                List<string> textCol = new List<string>();
                bool hasKeyText = false;
                for (int i = 0; i < selectObjCount; i++)
                {
                    // Only entities whose object name matches this lookup are read; their
                    // insertion points and trimmed strings are collected in parallel, and
                    // textHeight keeps the height of the first one.
                    if (!AreStringsEqual2(GetObjectName(GetSelectionItem(sset, i)), StringTable.StringLookup.pIFxCpRCA9(23092)))
                    {
                        continue;
                    }

                    currentEntity = (ToCAD.Entity)GetSelectionItem(sset, i);
                    insertCol.Add((double[])GetInsertionPoint(currentEntity));
                    textCol.Add((string)TrimText(GetTextString(currentEntity)));
                    if (StringContains(TrimText(GetTextString(currentEntity)), StringTable.StringLookup.pIFxCpRCA9(23112)))
                    {
                        hasKeyText = true;
                    }
                    if (textHeight == 0d)
                    {
                        textHeight = GetEntityHeight(currentEntity);
                    }
                    SetEntityColor(GetSelectionItem(sset, i), color);
                }

                // When at least one text was read and any of them contains the key substring, the
                // text list takes the place of the computed polyline lengths in the third result
                // slot.
                if (GetStringListCount(textCol) > 0 && hasKeyText)
                {
                    lengthCol = textCol;
                }
            }

            // 第二次选择：标注文字
            string titleStr = "";
            string captureStr = "";
            string remainStr = "";
            if (selectObjCount > 0)
            {
                // Second prompt and selection; when the first selection held nothing, title,
                // captured value and remainder stay empty.
                PlayFile(StringTable.StringLookup.pIFxCpRCA9(23118));
                sset = (ToCAD.SelectionSet)InvokeSelectionMethod(StringTable.StringLookup.pIFxCpRCA9(23144), "");
                for (int i = 0; i < GetSelectionCount(sset); i++)
                {
                    currentEntity = (ToCAD.Entity)GetSelectionItem(sset, i);
                    string str = (string)TrimText(GetTextString(currentEntity));
                    str = ReplacePlaceholders(str, GlobalSetup.FirstLevelRef, GlobalSetup.SecondLevelRef, GlobalSetup.ThirdLevelRef, GlobalSetup.FourthLevelRef);

                    string pattern = StringTable.StringLookup.pIFxCpRCA9(23156);
                    // height only chooses between two title patterns here and is otherwise echoed
                    // into the result.
                    if (height == 0)
                    {
                        pattern = StringTable.StringLookup.pIFxCpRCA9(23170);
                    }

                    // Only the first two selected items can add to the title, each contributing
                    // its text up to the first space; items failing this test fall through to the
                    // capture check.
                    if (i < 2 && RegexIsMatch(str, pattern))
                    {
                        titleStr = (string)ConcatTwoStrings(titleStr, ((object[])SplitText(str, new char[] { ' ' }))[0]);
                    }
                    else
                    {
                        pattern = StringTable.StringLookup.pIFxCpRCA9(23224);
                        // Only the first match is captured; later matches and all other strings
                        // are concatenated into remainStr with no separator.
                        if (AreStringsEqual2(captureStr, "") && RegexIsMatch(str, pattern))
                        {
                            Match match = (Match)RegexMatch(str, pattern);
                            captureStr = (string)GetCaptureValue(match);
                        }
                        else
                        {
                            remainStr = (string)ConcatTwoStrings(remainStr, str);
                        }
                    }
                }
            }

            // Thirteen slots in fixed order; callers read by index, so inserting or reordering an
            // entry shifts every later slot.
            result.Add(CornersCol);
            result.Add(insertCol);
            result.Add(lengthCol);
            result.Add(textHeight);
            result.Add(angleArrCol);
            result.Add(angleWeight);
            result.Add(height);
            result.Add(titleStr);
            result.Add(captureStr);
            result.Add(remainStr);
            result.Add(thicknessStr);
            // The notice slot is empty when a thickness was found and holds a looked-up string
            // otherwise.
            result.Add(hasThickness ? "" : StringTable.StringLookup.pIFxCpRCA9(23356));
            result.Add(num);
            return result;
        }

        /// <summary>
        /// Returns the unsigned angle in radians between segment directions angle1 and angle2 at
        /// their shared vertex. For example, angle1 = 0 and angle2 = π/2 give |π + π/2| = 1.5π;
        /// that exceeds π, so it becomes -0.5π and the result is 0.5π, while equal directions give
        /// π.
        /// </summary>
        double GetTurnAngle(double angle1, double angle2)
        {
            double theta, turnAngle;

            theta = AbsoluteValue(Math.PI - angle1 + angle2);
            if (theta > Math.PI) theta -= Math.PI * 2;
            turnAngle = AbsoluteValue(theta);

            return turnAngle;
        }
    }
}
