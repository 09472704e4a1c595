/*
 * Collects length, area and text values from the drawing for the caller, and builds tables of
 * matching text labels for CreateProfileEntity. PickTool reads a mode number from the user and
 * then either reads picked text, measures points the user picks, measures selected lines, arcs and
 * polylines, reads text or measurements, or labels areas. Every value it finds is added to the
 * returned list as a string. Liangbianhao_tongji sorts selected text into two tables by rotation
 * and hands the non-empty ones to CreateProfileEntity, threading the running id through each call.
 * Both methods set shared instance fields such as currentEntity, CurrentLine and CurrentPolyline
 * as they go.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Threading;
using System.Windows.Forms;
using System.Runtime.CompilerServices;

namespace Publics
{
    public partial class Acad : Methods
    {
        /// <summary>
        /// Returns one string per measured or read value. hxxk is the width given to a polyline
        /// drawn in mode 3, and bzzg is the text height passed to every label.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public List<string> PickTool(double hxxk, double bzzg)
        {
            // The list is returned as it stands even when the outer catch fires, so a failure
            // partway through still hands back the values collected so far.
            List<string> result = new List<string>();
            try
            {
                double[] startpoint = new double[3] { 0, 0, 0 };
                double[] endpoint = new double[3] { 0, 0, 0 };
                double[] currentpoint = new double[3] { 0, 0, 0 };
                ToCAD.SelectionSet objset;
                string[] parametersName = new string[7] { "textName", "lineName", "PlineName", "AcurateLineName", "JiaoDuName", "TotalLenName", "MJName" };
                int num = 1;
                // If GetInteger throws, the exception is swallowed and num keeps its default of 1,
                // so the text-reading mode runs.
                try
                {
                    num = ToCAD.Utility.GetInteger($"PickToolparameter{parametersName[1]}_{parametersName[2]}_{parametersName[3]}_{parametersName[4]}_{parametersName[5]}_{parametersName[6]}_{parametersName[0]}");
                }
                catch
                {
                }
                // The layer is added before any mode runs, including when num matches none of the
                // modes and nothing else happens.
                AddLayer("长度文字", 3);
                if (num == 1)
                {
                    objset = BuildSelectionSet("选择多段线", "");
                    if (objset.Count > 0)
                    {
                        BoFang("选择成功");
                    }
                    // Each selected entity is read through TextString, so this mode expects text
                    // objects in the selection.
                    for (int i = 0; i < objset.Count; i++)
                    {
                        this.currentEntity = objset[i];
                        result.Add(this.currentEntity.TextString.Trim());
                    }
                }
                else if (num == 2)
                {
                    // Collects at most 100 separate two-point segments. Any exception from picking
                    // or drawing ends the loop, and the segments already measured stay in the
                    // result.
                    for (int i = 0; i < 100; i++)
                    {
                        try
                        {
                            startpoint = ToCAD.Utility.GetPoint("起点");
                            endpoint = ToCAD.Utility.GetPoint(startpoint, "");
                            double num2 = Math.Abs(startpoint[0] - endpoint[0]);
                            double num3 = Math.Abs(startpoint[1] - endpoint[1]);
                            // Planar distance: for start (0,0) and end (3,4), num2=3 and num3=4,
                            // so the square root is 5 before it is passed to ceiling with 5.
                            double num4 = ceiling(Math.Sqrt(num2 * num2 + num3 * num3), 5);
                            result.Add($"{num4}");
                            DrawMidpointLabel($"{num4}", startpoint, endpoint, bzzg);
                            this.CurrentLine = ToCAD.Document.AddLine(startpoint, endpoint);
                        }
                        catch
                        {
                            break;
                        }
                    }
                }
                else if (num == 3)
                {
                    // Holds flat x,y pairs in picking order, which is the coordinate layout the
                    // lightweight polyline call below is given.
                    List<double> pointlist = new List<double>();
                    try
                    {
                        startpoint = ToCAD.Utility.GetPoint("请指定起点");
                        pointlist.Add(startpoint[0]);
                        pointlist.Add(startpoint[1]);
                        BoFang("请指定下一点");
                        // Each endpoint becomes the next start, so the segments chain into one
                        // path of up to 100 segments. An exception from GetPoint leaves the loop
                        // through the catch below, and the polyline is still built from the points
                        // gathered.
                        for (int i = 0; i < 100; i++)
                        {
                            endpoint = ToCAD.Utility.GetPoint(startpoint, "");
                            BoFang("下一点");
                            double num2 = Math.Abs(startpoint[0] - endpoint[0]);
                            double num3 = Math.Abs(startpoint[1] - endpoint[1]);
                            double num4 = ceiling(Math.Sqrt(num2 * num2 + num3 * num3), 5);
                            result.Add($"{num4}");
                            DrawMidpointLabel($"{num4}", startpoint, endpoint, bzzg);
                            startpoint = endpoint;
                            pointlist.Add(startpoint[0]);
                            pointlist.Add(startpoint[1]);
                        }
                    }
                    catch
                    {
                    }
                    // More than 3 coordinates means at least two points. A start point with no
                    // next point (2 coordinates) draws no polyline.
                    if (pointlist.Count > 3)
                    {
                        double[] points = new double[pointlist.Count];
                        pointlist.CopyTo(points);
                        this.CurrentPolyline = ToCAD.Document.AddLightWeightPolyline(points);
                        this.CurrentPolyline.ConstantWidth = hxxk;
                    }
                }
                else if (num == 4)
                {
                    objset = BuildSelectionSet("选择多段线或者直线", "");
                    BoFang("选择成功");
                    for (int i = 0; i < objset.Count; i++)
                    {
                        // Only these three object names are measured. Any other selected entity is
                        // skipped without a result entry.
                        if (objset[i].ObjectName == "AcDbLine")
                        {
                            this.CurrentLine = objset[i];
                            double num4 = ceiling(this.CurrentLine.Length, 5);
                            startpoint[0] = this.CurrentLine.StartPoint[0];
                            startpoint[1] = this.CurrentLine.StartPoint[1];
                            endpoint[0] = this.CurrentLine.EndPoint[0];
                            endpoint[1] = this.CurrentLine.EndPoint[1];
                            result.Add($"{num4}");
                            DrawMidpointLabel($"{num4}", startpoint, endpoint, bzzg);
                        }
                        else if (objset[i].ObjectName == "AcDbArc")
                        {
                            this.CurrentArc = objset[i];
                            double num4 = ceiling(this.CurrentArc.ArcLength, 5);
                            startpoint[0] = this.CurrentArc.StartPoint[0];
                            startpoint[1] = this.CurrentArc.StartPoint[1];
                            endpoint[0] = this.CurrentArc.EndPoint[0];
                            endpoint[1] = this.CurrentArc.EndPoint[1];
                            result.Add($"{num4}");
                            currentpoint = ToCAD.Utility.GetPoint("请指定插入点");
                            ToCAD.Document.AddText($"线头坐标值:{num4}", currentpoint, bzzg);
                        }
                        else if (objset[i].ObjectName == "AcDbPolyline")
                        {
                            this.CurrentPolyline = objset[i];
                            startpoint[0] = this.CurrentPolyline.get_Coordinate(0)[0];
                            startpoint[1] = this.CurrentPolyline.get_Coordinate(0)[1];
                            // Coordinates holds x,y pairs, so half its length minus one is the
                            // last vertex index: 8 coordinates means 4 vertices and index 3.
                            endpoint[0] = this.CurrentPolyline.get_Coordinate(this.CurrentPolyline.Coordinates.Length / 2 - 1)[0];
                            endpoint[1] = this.CurrentPolyline.get_Coordinate(this.CurrentPolyline.Coordinates.Length / 2 - 1)[1];
                            double num4 = ceiling(this.CurrentPolyline.Length, 5);
                            result.Add($"{num4}");
                            DrawMidpointLabel($"{num4}", startpoint, endpoint, bzzg);
                        }
                    }
                }
                else if (num == 5)
                {
                    objset = BuildSelectionSet("选择文字或者标注", "");
                    BoFang("选择成功");
                    for (int i = 0; i < objset.Count; i++)
                    {
                        if (objset[i].ObjectName == "AcDbText")
                        {
                            this.currentEntity = objset[i];
                            result.Add(this.currentEntity.TextString.Trim());
                        }
                        else if (objset[i].ObjectName == "AcDbMText")
                        {
                            ToCAD.Entity text_obj = objset[i];
                            // Keeps only the text after the last semicolon: "a;b;12.5" gives
                            // "12.5". Text with no semicolon is kept whole.
                            string[] Lssplit = text_obj.TextString.Split(';');
                            result.Add(Lssplit[Lssplit.Length - 1]);
                        }
                        else
                        {
                            // Any selected entity that is neither single-line nor multiline text
                            // contributes its Measurement() value instead.
                            ToCAD.Entity outEnt = objset[i];
                            result.Add($"{outEnt.Measurement()}");
                        }
                    }
                }
                else if (num == 6)
                {
                    objset = BuildSelectionSet("选择闭合多段线或者填充", "");
                    BoFang("选择成功");
                    for (int i = 0; i < objset.Count; i++)
                    {
                        this.CurrentPolyline = objset[i];
                        // The area is divided by 1,000,000 and rounded to 3 places before it is
                        // labeled as square metres: an area of 2,534,000 gives 2.534.
                        string text = $"{Math.Round(this.CurrentPolyline.Area / 1000000, 3)}";
                        endpoint = ToCAD.Utility.GetPoint("面积");
                        this.currentEntity = ToCAD.Document.AddText($"{text}(平方米)", endpoint, bzzg);
                        result.Add($"{text}");
                    }
                    // Blocks the calling thread for two seconds after the area labels are placed,
                    // before the method returns.
                    Thread.Sleep(2000);
                }
            }
            catch (Exception ex)
            {
                // The window is switched with SetWindow(1) before the message box is shown, and
                // the method then returns the partial result.
                SetWindow(1);
                MessageBox.Show(ex.Message, "提示", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
            }
            return result;
        }

        /// <summary>
        /// Returns the id, advanced by each CreateProfileEntity call that runs. The caller's id
        /// comes back unchanged when nothing is selected, no rows match, or bhsx matches no
        /// dispatch string.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public int Liangbianhao_tongji(string xdzf, string bhsx, int id, int bzzg)
        {
            PlayFile(StringTable.StringLookup.pIFxCpRCA9(13706));
            ToCAD.SelectionSet selection = (ToCAD.SelectionSet)InvokeSelectionMethod(StringTable.StringLookup.pIFxCpRCA9(13726), "");
            // A null selection ends the method before any table or text style is set up.
            if (selection == null)
            {
                return id;
            }

            string excludeText = StringTable.StringLookup.pIFxCpRCA9(13738);
            // When xdzf differs from this lookup string, both the search text and the exclusion
            // text are replaced. Otherwise the caller's xdzf is kept and the default exclusion
            // applies.
            if (xdzf != StringTable.StringLookup.pIFxCpRCA9(13744))
            {
                xdzf = StringTable.StringLookup.pIFxCpRCA9(13752);
                excludeText = StringTable.StringLookup.pIFxCpRCA9(13758);
            }
            TextTypy(StringTable.StringLookup.pIFxCpRCA9(13766), 0.8f);

            // Eight columns: one string, five doubles and two ints. secondTable is cloned from it,
            // so it has the same schema but no rows.
            DataTable firstTable = new DataTable();
            firstTable.Columns.Add(StringTable.StringLookup.pIFxCpRCA9(13774), typeof(string));
            firstTable.Columns.Add(StringTable.StringLookup.pIFxCpRCA9(13786), typeof(double));
            firstTable.Columns.Add(StringTable.StringLookup.pIFxCpRCA9(13800), typeof(double));
            firstTable.Columns.Add(StringTable.StringLookup.pIFxCpRCA9(13814), typeof(double));
            firstTable.Columns.Add(StringTable.StringLookup.pIFxCpRCA9(13830), typeof(double));
            firstTable.Columns.Add(StringTable.StringLookup.pIFxCpRCA9(13844), typeof(double));
            firstTable.Columns.Add(StringTable.StringLookup.pIFxCpRCA9(13858), typeof(int));
            firstTable.Columns.Add(StringTable.StringLookup.pIFxCpRCA9(13866), typeof(int));
            DataTable secondTable = firstTable.Clone();

            double textHeight = 0.0;
            for (int index = 0; index < selection.Count; index++)
            {
                currentEntity = selection[index];
                string text = currentEntity.TextString.Trim();
                // Only the first space-separated token of the trimmed text is tested and stored.
                // Text that has a space after it contributes just its first word.
                string[] parts = text.Split(' ');
                if (!parts[0].Contains(xdzf) || parts[0].Contains(excludeText))
                {
                    continue;
                }

                // A rotation below 0.7854 rad (about 45 degrees) or above 5.5 rad (about 315
                // degrees) counts as near-horizontal text for the first table. A rotation of
                // 1.5708 (90 degrees) fails this test and can only go to the second table.
                if ((bhsx == StringTable.StringLookup.pIFxCpRCA9(13876) || bhsx == StringTable.StringLookup.pIFxCpRCA9(13884))
                    && (currentEntity.Rotation < 0.7854 || currentEntity.Rotation > 5.5))
                {
                    DataRow row = firstTable.NewRow();
                    row[0] = parts[0].Trim();
                    double[] point = (double[])currentEntity.InsertionPoint;
                    row[1] = point[0];
                    row[2] = point[1];
                    row[3] = currentEntity.Rotation;
                    // The cast truncates toward zero: x=12345.6 stores 12, and x=-500 stores 0.
                    row[4] = (int)(point[0] / 1000.0);
                    row[5] = (int)(point[1] / 1000.0);
                    row[6] = 0;
                    row[7] = 1;
                    firstTable.Rows.Add(row);
                    // The text height comes from the first row that matches in either table, and
                    // later entities do not change it. It stays 0.0 if nothing matches.
                    if (textHeight == 0.0)
                    {
                        textHeight = currentEntity.Height;
                    }
                }
                else if ((bhsx == StringTable.StringLookup.pIFxCpRCA9(13892) || bhsx == StringTable.StringLookup.pIFxCpRCA9(13900))
                    && currentEntity.Rotation >= 0.7854 && currentEntity.Rotation <= 5.5)
                {
                    DataRow row = secondTable.NewRow();
                    row[0] = parts[0].Trim();
                    double[] point = (double[])currentEntity.InsertionPoint;
                    row[1] = point[0];
                    row[2] = point[1];
                    row[3] = currentEntity.Rotation;
                    row[4] = (int)(point[0] / 1000.0);
                    row[5] = (int)(point[1] / 1000.0);
                    row[6] = 0;
                    row[7] = 1;
                    secondTable.Rows.Add(row);
                    if (textHeight == 0.0)
                    {
                        textHeight = currentEntity.Height;
                    }
                }
            }

            // Each table is passed on only when it has rows, and when both are used the second
            // call receives the id returned by the first.
            if (bhsx == StringTable.StringLookup.pIFxCpRCA9(13908))
            {
                if (firstTable.Rows.Count > 0)
                {
                    id = CreateProfileEntity(firstTable, StringTable.StringLookup.pIFxCpRCA9(13916), id, bzzg, textHeight);
                }
            }
            else if (bhsx == StringTable.StringLookup.pIFxCpRCA9(13924))
            {
                if (secondTable.Rows.Count > 0)
                {
                    id = CreateProfileEntity(secondTable, StringTable.StringLookup.pIFxCpRCA9(13932), id, bzzg, textHeight);
                }
            }
            else if (bhsx == StringTable.StringLookup.pIFxCpRCA9(13940))
            {
                if (firstTable.Rows.Count > 0)
                {
                    id = CreateProfileEntity(firstTable, StringTable.StringLookup.pIFxCpRCA9(13948), id, bzzg, textHeight);
                }
                if (secondTable.Rows.Count > 0)
                {
                    id = CreateProfileEntity(secondTable, StringTable.StringLookup.pIFxCpRCA9(13956), id, bzzg, textHeight);
                }
            }

            return id;
        }
    }
}
