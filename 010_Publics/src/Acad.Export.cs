/*
 * Numbers selected drawing texts whose first word matches a prefix the user types, and reads a
 * scale factor from a picked object. ExportSelectionToTable collects the matching texts into a
 * DataTable with position, rotation and height. It sorts them through the table's default view and
 * writes a sequential number beside each text in sorted order. GetScale looks at one picked object
 * and either takes its linear scale factor or divides a value from ParseEntityValue by a measured
 * length. ExportSelectionToTable and one branch of ParseEntityValue overwrite the shared
 * currentEntity field.
 */
using System.Data;

namespace Publics
{
    public partial class Acad : Methods
    {
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public void ExportSelectionToTable()
        {
            // Rows below are filled by column name, so they rely on the columns added here
            // existing with matching names.
            DataTable table = new DataTable();
            AddColumn(GetTableColumns(table), StringTable.StringLookup.pIFxCpRCA9(14172), GetTypeFromHandle(GetTypeHandleFromToken(16777219)));
            AddColumn(GetTableColumns(table), StringTable.StringLookup.pIFxCpRCA9(14184), GetTypeFromHandle(GetTypeHandleFromToken(16777316)));
            AddColumn(GetTableColumns(table), StringTable.StringLookup.pIFxCpRCA9(14198), GetTypeFromHandle(GetTypeHandleFromToken(16777316)));
            AddColumn(GetTableColumns(table), StringTable.StringLookup.pIFxCpRCA9(14212), GetTypeFromHandle(GetTypeHandleFromToken(16777316)));
            AddColumn(GetTableColumns(table), StringTable.StringLookup.pIFxCpRCA9(14228), GetTypeFromHandle(GetTypeHandleFromToken(16777316)));
            AddColumn(GetTableColumns(table), StringTable.StringLookup.pIFxCpRCA9(14242), GetTypeFromHandle(GetTypeHandleFromToken(16777316)));
            AddColumn(GetTableColumns(table), StringTable.StringLookup.pIFxCpRCA9(14256), GetTypeFromHandle(GetTypeHandleFromToken(16777316)));
            PlayFile(StringTable.StringLookup.pIFxCpRCA9(14270));

            // A null selection means nothing was picked, and the method returns before any layer
            // or text is created.
            ToCAD.SelectionSet ssobj = (ToCAD.SelectionSet)InvokeSelectionMethod(StringTable.StringLookup.pIFxCpRCA9(14290), "");
            if (ssobj == null)
            {
                return;
            }

            string input = PromptInputString(StringTable.StringLookup.pIFxCpRCA9(14302), StringTable.StringLookup.pIFxCpRCA9(14394));
            // The reply is split on '+': the first part is the prefix, the optional second is the
            // starting number (default 1), and the optional third is the size passed to CreateText
            // (default 500). For example "P+5+300" gives prefix "P", numbering from 5 and size
            // 300.
            string[] parts = (string[])SplitText(input, new char[] { '+' });
            string prefix = parts[0];
            string exclude = StringTable.StringLookup.pIFxCpRCA9(14414);
            // Two special replies replace both the prefix and the exclude string, so the filter
            // below then uses different match and reject strings.
            if (AreStringsEqual2(prefix, StringTable.StringLookup.pIFxCpRCA9(14420)))
            {
                prefix = StringTable.StringLookup.pIFxCpRCA9(14428);
                exclude = StringTable.StringLookup.pIFxCpRCA9(14434);
            }
            else if (AreStringsEqual2(prefix, StringTable.StringLookup.pIFxCpRCA9(14442)))
            {
                prefix = StringTable.StringLookup.pIFxCpRCA9(14450);
                exclude = StringTable.StringLookup.pIFxCpRCA9(14456);
            }

            int startNumber = 1;
            int size = 500;
            if (parts.Length > 1)
            {
                startNumber = IsNumeric(parts[1]);
            }
            if (parts.Length > 2)
            {
                size = IsNumeric(parts[2]);
            }
            AddLayer(StringTable.StringLookup.pIFxCpRCA9(14464), 3);

            // collect the matching texts with their positions
            int count = GetSelectionCount(ssobj);
            for (int index = 0; index < count; index++)
            {
                currentEntity = (ToCAD.Entity)GetSelectionItem(ssobj, index);
                string text = (string)TrimText(GetTextString(currentEntity));
                string[] words = (string[])SplitText(text, new char[] { ' ' });
                // A text is kept only when its first space-separated word contains the prefix and
                // does not contain the exclude string. Any other text is skipped without a row.
                if (!StringContains(words[0], prefix) || StringContains(words[0], exclude))
                {
                    continue;
                }

                DataRow row = (DataRow)CreateRow(table);
                SetRowValue(row, StringTable.StringLookup.pIFxCpRCA9(14476), TrimText(words[0]));
                double[] point = (double[])GetInsertionPoint(currentEntity);
                SetRowValue(row, StringTable.StringLookup.pIFxCpRCA9(14488), point[0]);
                SetRowValue(row, StringTable.StringLookup.pIFxCpRCA9(14502), point[1]);
                SetRowValue(row, StringTable.StringLookup.pIFxCpRCA9(14516), GetRotation(currentEntity));
                SetRowValue(row, StringTable.StringLookup.pIFxCpRCA9(14532), GetEntityHeight(currentEntity));
                // The last two columns hold the coordinates divided by 1000 and truncated toward
                // zero. For example x = 2345.6 gives 2, and x = -1500 gives -1.
                SetRowValue(row, StringTable.StringLookup.pIFxCpRCA9(14546), (int)(point[0] / 1000d));
                SetRowValue(row, StringTable.StringLookup.pIFxCpRCA9(14560), (int)(point[1] / 1000d));
                AddRow(GetTableRows(table), row);
            }

            // The sort is applied on the default view and copied into a new table, so the
            // numbering loop walks rows in sort order rather than selection order.
            SetViewSort(GetDefaultView(table), StringTable.StringLookup.pIFxCpRCA9(14574));
            DataTable sorted = (DataTable)ConvertViewToTable(GetDefaultView(table));
            double[] position = new double[3];
            TextTypy(StringTable.StringLookup.pIFxCpRCA9(14616), 0.8f);

            // place the numbers beside the sorted texts
            for (int index = 0; index < GetCollectionCount(GetTableRows(sorted)); index++)
            {
                double x = (double)GetRowValue(GetRowByIndex(GetTableRows(sorted), index), StringTable.StringLookup.pIFxCpRCA9(14624));
                double y = (double)GetRowValue(GetRowByIndex(GetTableRows(sorted), index), StringTable.StringLookup.pIFxCpRCA9(14638));
                double angle = (double)GetRowValue(GetRowByIndex(GetTableRows(sorted), index), StringTable.StringLookup.pIFxCpRCA9(14652));
                double height = (double)GetRowValue(GetRowByIndex(GetTableRows(sorted), 0), StringTable.StringLookup.pIFxCpRCA9(14668));
                // Angles above a quarter turn (with a 0.01 rad tolerance) up to three quarter
                // turns are turned back by half a turn. A quarter turn is then added so the offset
                // points perpendicular to the text. For angle π: π−π = 0, plus π/2 gives an offset
                // straight up of 1.3 times the height; angle 0 also gives straight up.
                if (angle - 0.01 > 1.5707963267948966 && angle <= 4.71238898038469)
                {
                    angle -= 3.141592653589793;
                }
                angle += 1.5707963267948966;
                position[0] = x + Cosine(angle) * height * 1.3;
                position[1] = y + Sine(angle) * height * 1.3;
                // Each number is startNumber plus the sorted row index, so with startNumber 5 the
                // third sorted text gets 7.
                currentEntity = (ToCAD.Entity)CreateText(ConcatObjects(startNumber + index, StringTable.StringLookup.pIFxCpRCA9(14682)), position, size);
                // The number takes the row's stored rotation, not the adjusted angle used for the
                // offset, and is given color 6.
                SetRotation(currentEntity, (double)GetRowValue(GetRowByIndex(GetTableRows(sorted), index), StringTable.StringLookup.pIFxCpRCA9(14688)));
                SetEntityColor(currentEntity, 6);
            }
        }

        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public void CadDataTableToExcel()
        {
        }

        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public float GetScale()
        {
            // The result stays 1 when nothing qualifies, when the parsed value is not positive, or
            // when any step throws, because the catch swallows every exception.
            float result = 1f;
            try
            {
                ToCAD.SelectionSet sr = (ToCAD.SelectionSet)InvokeSelectionMethod(StringTable.StringLookup.pIFxCpRCA9(14704), "");
                // Only the first selected item is examined. Two object types supply their linear
                // scale factor directly, and two others supply a parsed value that is divided by a
                // measured length.
                if (AreStringsEqual2(GetObjectName(GetSelectionItem(sr, 0)), StringTable.StringLookup.pIFxCpRCA9(14748))
                    || AreStringsEqual2(GetObjectName(GetSelectionItem(sr, 0)), StringTable.StringLookup.pIFxCpRCA9(14792)))
                {
                    ToCAD.Entity d = (ToCAD.Entity)GetSelectionItem(sr, 0);
                    result = (float)GetLinearScaleFactor(d);
                }
                else if (AreStringsEqual2(GetObjectName(GetSelectionItem(sr, 0)), StringTable.StringLookup.pIFxCpRCA9(14836))
                    || AreStringsEqual2(GetObjectName(GetSelectionItem(sr, 0)), StringTable.StringLookup.pIFxCpRCA9(14856)))
                {
                    float value = ParseEntityValue((ToCAD.Entity)GetSelectionItem(sr, 0));
                    if (value > 0f)
                    {
                        // The scale is the read value over the length returned by
                        // MeasuringLength1; for example 500 over 250 gives 2.
                        result = value / MeasuringLength1(StringTable.StringLookup.pIFxCpRCA9(14878), false);
                    }
                }
            }
            catch
            {
            }

            return result;
        }

        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        private float ParseEntityValue(ToCAD.Entity selectedSet)
        {
            // Returns 0 for any object type not matched below, and GetScale then keeps its default
            // of 1.
            float result = 0f;
            if (AreStringsEqual2(GetObjectName(selectedSet), StringTable.StringLookup.pIFxCpRCA9(14894)))
            {
                string sp = (string)GetTextOverride(selectedSet);
                // When the override text is empty or fails the pattern, the entity's own
                // measurement is used. Otherwise the override is parsed with ParseInt2.
                if (!IsStringDifferent(sp, "") || !RegexIsMatch(sp, StringTable.StringLookup.pIFxCpRCA9(14938)))
                {
                    result = (float)GetMeasurement(selectedSet);
                }
                else
                {
                    result = ParseInt2(sp);
                }
            }
            else if (AreStringsEqual2(GetObjectName(selectedSet), StringTable.StringLookup.pIFxCpRCA9(14958)))
            {
                string sp = (string)GetTextOverride(selectedSet);
                if (!IsStringDifferent(sp, "") || !RegexIsMatch(sp, StringTable.StringLookup.pIFxCpRCA9(15002)))
                {
                    result = (float)GetMeasurement(selectedSet);
                }
                else
                {
                    result = ParseInt2(sp);
                }
            }
            else if (AreStringsEqual2(GetObjectName(selectedSet), StringTable.StringLookup.pIFxCpRCA9(15022)))
            {
                // This branch also overwrites the shared currentEntity field before reading the
                // trimmed text as a number.
                currentEntity = selectedSet;
                string ssw = (string)TrimText(GetTextString(currentEntity));
                result = IsNumeric(ssw);
            }
            else if (AreStringsEqual2(GetObjectName(selectedSet), StringTable.StringLookup.pIFxCpRCA9(15042)))
            {
                // The text is split on ';' and only the last segment is parsed, so "a;b;12" yields
                // the value parsed from "12".
                string[] sss = (string[])SplitText(GetTextString(selectedSet), new char[] { ';' });
                result = IsNumeric(sss[sss.Length - 1]);
            }

            return result;
        }
    }
}
