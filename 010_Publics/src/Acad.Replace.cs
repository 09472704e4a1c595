/*
 * Reads and rewrites entities from drawing selection sets. Which entities match is decided by
 * comparing each one's object name with string-table entries. ComputeEntityCoordinates turns a
 * recognised entity into a point whose third coordinate holds a number taken from its text, text
 * override or measurement. Replace rewrites the text of every selected entity by substring
 * replacement while driving a progress bar and a label. tiqushuxingwenzi re-creates matching
 * entities as new text through DimensionText and deletes the originals. All three methods write
 * the shared currentEntity field.
 */
using System.Text.RegularExpressions;
using System.Windows.Forms;
using ToCAD;

namespace Publics
{
    public partial class Acad : Methods
    {
        /// <summary>
        /// Picks one of four branches by object name: the first two read a text override, and the
        /// last two read the entity's own text. It returns the text position or insertion point
        /// with index 2 overwritten by the number found.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        private double[] ComputeEntityCoordinates(Entity e)
        {
            // Default when no branch matches, so an unrecognised entity yields the point (0, 0,
            // 0).
            double[] basePoint = new double[3];
            double zValue = 0d;
            Entity entity;
            string overrideText;
            string text;
            if (AreStringsEqual2(GetObjectName(e), StringTable.StringLookup.pIFxCpRCA9(15064)))
            {
                entity = e;
                overrideText = (string)GetTextOverride(entity);
                // Uses the measured value when the override is empty or fails the pattern, so only
                // an override that matches replaces the measurement.
                if (!IsStringDifferent(overrideText, "") || !RegexIsMatch(overrideText, StringTable.StringLookup.pIFxCpRCA9(15108)))
                {
                    zValue = GetMeasurement(entity);
                }
                else
                {
                    zValue = ParseDouble(overrideText);
                }
                basePoint = (double[])GetTextPosition(entity);
            }
            else if (AreStringsEqual2(GetObjectName(e), StringTable.StringLookup.pIFxCpRCA9(15128)))
            {
                entity = e;
                overrideText = (string)GetTextOverride(entity);
                if (!IsStringDifferent(overrideText, "") || !RegexIsMatch(overrideText, StringTable.StringLookup.pIFxCpRCA9(15172)))
                {
                    zValue = GetMeasurement(entity);
                }
                else
                {
                    zValue = ParseDouble(overrideText);
                }
                basePoint = (double[])GetTextPosition(entity);
            }
            else if (AreStringsEqual2(GetObjectName(e), StringTable.StringLookup.pIFxCpRCA9(15192)))
            {
                // Unlike the other branches, this one stores the entity in the shared
                // currentEntity field, replacing whatever a caller had left there.
                currentEntity = e;
                text = (string)TrimText(GetTextString(currentEntity));
                // When the trimmed text is empty or does not match, zValue stays 0 while X and Y
                // still come from the insertion point.
                if (IsStringDifferent(text, "") && RegexIsMatch(text, StringTable.StringLookup.pIFxCpRCA9(15212)))
                {
                    zValue = ParseDouble(text);
                }
                basePoint = (double[])GetInsertionPoint(currentEntity);
            }
            else if (AreStringsEqual2(GetObjectName(e), StringTable.StringLookup.pIFxCpRCA9(15232)))
            {
                entity = e;
                text = (string)GetTextString(entity);
                if (IsStringDifferent(text, "") && RegexIsMatch(text, StringTable.StringLookup.pIFxCpRCA9(15254)))
                {
                    // A second pattern extracts a capture, and only that captured part is parsed,
                    // so other characters in the text never reach ParseDouble.
                    Match match = (Match)RegexMatch(text, StringTable.StringLookup.pIFxCpRCA9(15284));
                    zValue = ParseDouble(GetCaptureValue(match));
                }
                basePoint = (double[])GetInsertionPoint(entity);
            }
            // Assumes the returned point has at least three elements; index 2 is replaced
            // whichever branch ran.
            basePoint[2] = zValue;
            return basePoint;
        }
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public void Replace(string[] M, ProgressBar progressBar1, TextBox textBox2, Label label3, string[] arr = null)
        {
            // Any exception ends the whole run without a message, and edits already written to
            // earlier entities remain.
            try
            {
                if (!TextTypy(StringTable.StringLookup.pIFxCpRCA9(15310), 0.8f))
                {
                    return;
                }
                PlayFile(StringTable.StringLookup.pIFxCpRCA9(15324));
                SelectionSet ents = (SelectionSet)InvokeSelectionMethod(StringTable.StringLookup.pIFxCpRCA9(15336), "");
                SetProgressMaximum(progressBar1, GetSelectionCount(ents));
                SetProgressValue(progressBar1, 0);
                SetControlVisible(progressBar1, true);
                // The progress bar is placed over the text box, taking its location and size.
                SetControlLocation(progressBar1, GetControlLocation(textBox2));
                SetControlSize(progressBar1, GetControlSize(textBox2));
                string[] replacements = new string[4];
                replacements[0] = StringTable.StringLookup.pIFxCpRCA9(15348);
                replacements[1] = StringTable.StringLookup.pIFxCpRCA9(15362);
                replacements[2] = StringTable.StringLookup.pIFxCpRCA9(15376);
                replacements[3] = StringTable.StringLookup.pIFxCpRCA9(15390);
                int i = 0;
                while (i < GetSelectionCount(ents))
                {
                    currentEntity = (Entity)GetSelectionItem(ents, i);
                    if (arr == null)
                    {
                        if (IsStringDifferent(M[0], ""))
                        {
                            // Each replacement reads the text written by the previous one, so the
                            // steps chain in order from M[0] to M[3].
                            SetTextString(currentEntity, ReplaceText2(GetTextString(currentEntity), M[0], StringTable.StringLookup.pIFxCpRCA9(15418)));
                        }
                        if (IsStringDifferent(M[1], ""))
                        {
                            SetTextString(currentEntity, ReplaceText2(GetTextString(currentEntity), M[1], StringTable.StringLookup.pIFxCpRCA9(15432)));
                        }
                        if (IsStringDifferent(M[2], ""))
                        {
                            SetTextString(currentEntity, ReplaceText2(GetTextString(currentEntity), M[2], StringTable.StringLookup.pIFxCpRCA9(15446)));
                        }
                        if (IsStringDifferent(M[3], ""))
                        {
                            SetTextString(currentEntity, ReplaceText2(GetTextString(currentEntity), M[3], StringTable.StringLookup.pIFxCpRCA9(15460)));
                        }
                    }
                    else
                    {
                        int j = 0;
                        while (j < arr.Length)
                        {
                            string[] array2 = (string[])SplitText(arr[j], new char[]
                            {
                                ';'
                            });
                            int k = 0;
                            while (k < array2.Length)
                            {
                                // The style name is set only when a search string is actually
                                // found in the entity's text.
                                if (StringContains(GetTextString(currentEntity), array2[k]))
                                {
                                    SetTextString(currentEntity, ReplaceText2(GetTextString(currentEntity), array2[k], replacements[j]));
                                    SetStyleName(currentEntity, StringTable.StringLookup.pIFxCpRCA9(15404));
                                }
                                k++;
                            }
                            j++;
                        }
                    }
                    // The bar is set to i before incrementing while the label shows i + 1. With 5
                    // entities the bar ends at 4 and the label at 5.
                    SetProgressValue(progressBar1, i);
                    SetControlText2(label3, ConcatThree2(StringTable.StringLookup.pIFxCpRCA9(15474), i + 1, StringTable.StringLookup.pIFxCpRCA9(15488)));
                    i++;
                }
            }
            catch
            {
            }
        }
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public void tiqushuxingwenzi()
        {
            SelectionSet ents = (SelectionSet)InvokeSelectionMethod(StringTable.StringLookup.pIFxCpRCA9(15498), "");
            int i = 0;
            while (i < GetSelectionCount(ents))
            {
                if (AreStringsEqual2(GetObjectName(GetSelectionItem(ents, i)), StringTable.StringLookup.pIFxCpRCA9(15514)))
                {
                    try
                    {
                        Entity entity = (Entity)GetSelectionItem(ents, i);
                        string text = (string)GetTextString(entity);
                        // An empty text string falls back to the tag string.
                        if (AreStringsEqual2(text, ""))
                        {
                            text = (string)GetTagString(entity);
                        }
                        DimensionText((string)GetEntityLayer(entity), text, (double[])GetInsertionPoint(entity), (float)GetEntityHeight(entity), GetRotation(entity));
                        // The style is copied onto whatever currentEntity holds at this point, not
                        // onto the entity read in this loop.
                        SetStyleName(currentEntity, GetStyleName(entity));
                        // Deletion comes last, so if an earlier step throws, the catch skips this
                        // entity and the original stays in the drawing.
                        DeleteEntity(GetSelectionItem(ents, i));
                    }
                    catch
                    {
                    }
                }
                i++;
            }
        }
    }
}
