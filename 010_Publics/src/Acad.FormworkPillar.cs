/*
 * Reads entities the user picks in the drawing and turns them into tables, lists, measurements or
 * length labels. The first method collects the first vertex of every picked entity whose area lies
 * strictly between 500 and 3000. The second gathers text heights and strings, and
 * MB_PickPillarData pulls a name and two sizes out of picked text by regex, falling back to
 * summing picked values. The polyline methods draw or pick a polyline, report its area divided by
 * 1,000,000 and its length divided by 1000, and label each segment with its length. The
 * currentEntity and CurrentPolyline fields are shared and get overwritten by the methods that set
 * them.
 */
namespace Publics
{
    using System;
    using System.Collections;
    using System.Collections.Generic;
    using System.Data;
    using System.Runtime.CompilerServices;
    using System.Text.RegularExpressions;
    using ToCAD;

    public partial class Acad : Methods
    {
        [MethodImpl(MethodImplOptions.NoInlining)]
        public DataTable shiquzhujinzuobiao()
        {
            DataTable table = new DataTable();
            AddColumn(GetTableColumns(table), StringTable.StringLookup.GetString(21748), GetTypeFromHandle(GetTypeHandleFromToken(16777316)));
            AddColumn(GetTableColumns(table), StringTable.StringLookup.GetString(21762), GetTypeFromHandle(GetTypeHandleFromToken(16777316)));
            SelectionSet set = (SelectionSet) InvokeSelectionMethod(StringTable.StringLookup.GetString(21776), "");
            int num = GetSelectionCount(set);
            for (int num2 = 0; num2 < num; num2++)
            {
                Entity entity = (Entity) GetSelectionItem(set, num2);
                // Both bounds are strict, so an entity with area exactly 500 or 3000 gets no row.
                if ((GetArea(entity) < 3000.0) && (GetArea(entity) > 500.0))
                {
                    DataRow row = (DataRow) CreateRow(table);
                    // Column 0 takes x and column 1 takes y of the entity's first coordinate pair.
                    SetRowValueByIndex(row, 0, ((double[]) GetCoordinate(entity, 0))[0]);
                    SetRowValueByIndex(row, 1, ((double[]) GetCoordinate(entity, 0))[1]);
                    AddRow(GetTableRows(table), row);
                }
            }
            return table;
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public ArrayList huoquzigao_wenzi()
        {
            ArrayList list = new ArrayList();
            SelectionSet set = (SelectionSet) InvokeSelectionMethod(StringTable.StringLookup.GetString(21940), "");
            int num = GetSelectionCount(set);
            // An empty selection returns the empty list before PlayFile is reached.
            if (num <= 0)
            {
                return list;
            }
            PlayFile(StringTable.StringLookup.GetString(21952));
            List<int> data = new List<int>();
            List<string> list2 = new List<string>();
            for (int num2 = 0; num2 < num; num2++)
            {
                currentEntity = (Entity) GetSelectionItem(set, num2);
                // The height is rounded to 2 places and formatted, and only the last two
                // characters of that text are parsed into the stored integer.
                double num3 = RoundDigits(GetEntityHeight(currentEntity), 2);
                string str = num3.ToString(StringTable.StringLookup.GetString(21964));
                data.Add(ParseInt2(GetRightText(str, 2)));
                // Index i in data and in list2 always refers to the same picked entity, so the two
                // lists stay parallel.
                list2.Add((string) GetTextString(currentEntity));
            }
            // The order of these two calls decides that the height list comes before the text list
            // in the result.
            AddToArrayList(list, data);
            AddToArrayList(list, list2);
            return list;
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public void MB_PickPillarData(ref string zhuhao, ref float Bcc, ref float Hcc, int color)
        {
            PlayFile(StringTable.StringLookup.GetString(21976));
            SelectionSet set = (SelectionSet) InvokeSelectionMethod(StringTable.StringLookup.GetString(21994), "");
            int count = GetSelectionCount(set);
            for (int index = 0; index < count; index++)
            {
                string text = "";
                currentEntity = (Entity) GetSelectionItem(set, index);
                text = (string) TrimText(GetTextString(currentEntity));
                string namePattern = StringTable.StringLookup.GetString(22006);
                Match match;
                // If several texts match, the last one wins for zhuhao, but every match is
                // recolored.
                if (RegexIsMatch(text, namePattern))
                {
                    match = (Match) RegexMatch(text, namePattern);
                    zhuhao = (string) GetCaptureValue(match);
                    SetEntityColor(currentEntity, color);
                }
                string sizePattern = StringTable.StringLookup.GetString(22032);
                if (RegexIsMatch(text, sizePattern))
                {
                    match = (Match) RegexMatch(text, sizePattern);
                    // Bcc and Hcc come from two named groups of the same match, so one text must
                    // hold both sizes.
                    Bcc = ParseInt2(GetCaptureValue(GetGroupByName(GetMatchGroups(match), StringTable.StringLookup.GetString(22098))));
                    Hcc = ParseInt2(GetCaptureValue(GetGroupByName(GetMatchGroups(match), StringTable.StringLookup.GetString(22104))));
                    SetEntityColor(currentEntity, color);
                }
            }
            // Both sizes have to be nonzero to skip the manual picks, and the ref values passed in
            // by the caller count toward this test.
            if ((Bcc != 0f) && (Hcc != 0f))
            {
                return;
            }
            PlayFile(StringTable.StringLookup.GetString(22110));
            set = (SelectionSet) InvokeSelectionMethod(StringTable.StringLookup.GetString(22126), "");
            // Picked values are added to whatever Bcc already holds. For example, a text-derived
            // Bcc of 400 plus a picked value of 200 gives 600.
            for (int index = 0; index < GetSelectionCount(set); index++)
            {
                Bcc = Bcc + (int) RoundValue(ParseEntityValue((Entity) GetSelectionItem(set, index)));
            }
            PlayFile(StringTable.StringLookup.GetString(22170));
            set = (SelectionSet) InvokeSelectionMethod(StringTable.StringLookup.GetString(22186), "");
            for (int index = 0; index < GetSelectionCount(set); index++)
            {
                Hcc = Hcc + (int) RoundValue(ParseEntityValue((Entity) GetSelectionItem(set, index)));
            }
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public double MB_DrawPolyLine_GetArea(double[] pt, float lineW)
        {
            // The width is applied after the polyline is created, and the area is then reported in
            // units of 1,000,000. For example, 2,345,678 becomes 2.346.
            CurrentPolyline = (Entity) AddPolyline(pt);
            SetConstantWidth(CurrentPolyline, lineW);
            return RoundDigits(GetArea(CurrentPolyline) / 1000000.0, 3);
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public double[] MB_DrawPolyLine_GetAreaLength(double[] pt, float lineW)
        {
            double[] numArray2 = new double[2];
            CurrentPolyline = (Entity) AddPolyline(pt);
            // Slot 0 holds the area divided by 1,000,000 and slot 1 the length divided by 1000,
            // both rounded to 3 places.
            numArray2[0] = RoundDigits(GetArea(CurrentPolyline) / 1000000.0, 3);
            numArray2[1] = RoundDigits(GetLength2(CurrentPolyline) / 1000.0, 3);
            SetConstantWidth(CurrentPolyline, lineW);
            return numArray2;
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public string[] MB_GetPolyLine_GetAreaLength(float bl, float lineW, int color, float bzzg)
        {
            string[] strArray = new string[2];
            PlayFile(StringTable.StringLookup.GetString(22230));
            SelectionSet set = (SelectionSet) InvokeSelectionMethod(StringTable.StringLookup.GetString(22244), "");
            // With nothing selected, both returned strings are still null.
            if (GetSelectionCount(set) <= 0)
            {
                return strArray;
            }
            // Only the first selected entity is measured, recolored and labelled.
            CurrentPolyline = (Entity) GetSelectionItem(set, 0);
            // The area is scaled by bl squared. For example, an area of 4,000,000 with bl 2 gives
            // 16.
            strArray[0] = (string) ConcatObject(RoundDigits(GetArea(CurrentPolyline) / 1000000.0 * bl * bl, 3));
            SetConstantWidth(CurrentPolyline, lineW);
            SetEntityColor(GetSelectionItem(set, 0), color);
            List<double> list = AddSegmentLengthTexts(CurrentPolyline, bl, bzzg);
            string str = "";
            for (int num = 0; num < GetDoubleListCount(list); num++)
            {
                str = (string) ConcatThree2(str, StringTable.StringLookup.GetString(22268), list[num]);
            }
            // Each pass adds a separator before a length, and the result is cut from index 1
            // onward.
            strArray[1] = (string) SubstringFrom(str, 1);
            return strArray;
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        private List<double> AddSegmentLengthTexts(Entity entity, float fbl, float bzzg)
        {
            List<double> list = new List<double>();
            double[] numArray = new double[3];
            double[] numArray2 = null;
            double[] s;
            // Coordinates are flat x,y pairs. A closed polyline gets its first vertex appended, so
            // 4 vertices (8 doubles) become 10 doubles and yield 4 segments, including the closing
            // one.
            if (entity.Closed)
            {
                s = entity.Coordinates;
                numArray2 = new double[s.Length + 2];
                s.CopyTo(numArray2, 0);
                numArray2[s.Length] = s[0];
                numArray2[s.Length + 1] = s[1];
            }
            else
            {
                numArray2 = entity.Coordinates;
            }
            int num = 0;
            // The bound keeps num+3 inside the array, so each pass reads one segment from its
            // start pair to its end pair.
            while (num < numArray2.Length - 3)
            {
                double dx = Math.Abs(numArray2[num + 2] - numArray2[num]);
                double dy = Math.Abs(numArray2[num + 3] - numArray2[num + 1]);
                // The segment length is divided by 1000, scaled by fbl and rounded to 3 places.
                // For example, a 2500-unit segment with fbl 1 gives 2.5.
                double length = Math.Round(Math.Sqrt(dx * dx + dy * dy) / 1000.0 * fbl, 3);
                list.Add(length);
                string category = string.Concat(length);
                s = new double[3];
                s[0] = numArray2[num];
                s[1] = numArray2[num + 1];
                double[] c = new double[3];
                c[0] = numArray2[num + 2];
                c[1] = numArray2[num + 3];
                double d = ToCAD.Utility.AngleFromXAxis(s, c);
                int textLength = category.Length;
                // The label anchor starts at the segment midpoint before it is offset.
                numArray[0] = (s[0] + c[0]) / 2.0;
                numArray[1] = (s[1] + c[1]) / 2.0;
                // An angle between 2.9 and 3.4 radians means the segment points roughly along
                // negative x. The label is then shifted to the opposite side, by -1.2 times the
                // text height instead of 0.25 times it.
                if ((d > 2.9) && (d < 3.4))
                {
                    // The second offset grows by 0.3 times the text height for each character of
                    // the label.
                    numArray = CalTranslatedPoint(numArray, d, -bzzg * 1.2, textLength * bzzg * 0.3);
                }
                else
                {
                    numArray = CalTranslatedPoint(numArray, d, bzzg * 0.25, textLength * bzzg * 0.3);
                }
                currentEntity = Document.AddText(category, numArray, (double) bzzg);
                if ((d > 2.9) && (d < 3.4))
                {
                    // Subtracting pi keeps labels on near-leftward segments from being drawn
                    // upside down.
                    d -= Math.PI;
                }
                // The text is rotated about its own insertion point so it lines up with the
                // segment.
                currentEntity.Rotate(numArray, d);
                num += 2;
            }
            return list;
        }
    }
}
