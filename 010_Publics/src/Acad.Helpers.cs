/*
 * Wraps drawing, speech, sound, regex, string and DataTable operations in small static methods
 * that take loosely typed object arguments and cast each one to its concrete type at the call, so
 * a wrong runtime type throws InvalidCastException at that point. The static constructor runs
 * RunShutdown, then RunStartup, then creates the shared soundPlayer before any instance exists,
 * and each instance constructor runs RunStartup again. CollectSelectedTexts is the only instance
 * method: it builds a selection set, calls PlayFile, then rewrites bottom-based text alignments on
 * every selected entity. The DataTable wrappers chain into one pipeline: create or clone a table,
 * add typed columns and rows, sort its default view, then copy the view back into a table.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Text.RegularExpressions;
using ToCAD;


namespace Publics
{
    public partial class Acad : Methods
    {
        //修改文字对齐
        public string[] CollectSelectedTexts()
        {
            // Builds a selection set, calls PlayFile, and changes the alignment of each selected
            // entity in place; the returned array is sized to the selection count.
            SelectionSet ssets;
            int I;
            string[] kytArray;
            int J;
            string[] arr2;
            // The cast requires InvokeSelectionMethod to return a SelectionSet, otherwise
            // InvalidCastException is thrown before anything is changed.
            ssets = (SelectionSet)InvokeSelectionMethod(StringTable.StringLookup.pIFxCpRCA9(23474), "");
            PlayFile(StringTable.StringLookup.pIFxCpRCA9(23486));
            // With a count of 0 the loop body never runs and an empty array is returned; with 3
            // entities J runs 0, 1, 2.
            I = ssets.Count;
            kytArray = new string[I];
            J = 0;
            for (; J <= I - 1; J++)
            {
                // Writes the shared currentEntity member, so after the loop it still refers to the
                // last selected entity.
                currentEntity = (Entity)(ssets[J]);
                // Only the two bottom alignments are remapped: BottomLeft becomes Left and
                // BottomRight becomes Right, while any other alignment, such as Middle, is left as
                // it was.
                if (currentEntity.Alignment == Entity.acAlignment.acAlignmentBottomLeft)
                {
                    currentEntity.Alignment = Entity.acAlignment.acAlignmentLeft;
                }
                else if (currentEntity.Alignment == Entity.acAlignment.acAlignmentBottomRight)
                {
                    currentEntity.Alignment = Entity.acAlignment.acAlignmentRight;
                }
            }
            arr2 = kytArray;
            return arr2;
        }
        /// <summary>
        /// Each instance runs RunStartup, even though the static constructor has already run it
        /// once for the type.
        /// </summary>
        public Acad()
        {
            RunStartup();
        }
        /// <summary>
        /// Runs once, before the first instance or the first static member access; RunShutdown
        /// comes before RunStartup, and soundPlayer exists only after both have returned.
        /// </summary>
        static Acad()
        {
            RunShutdown();
            RunStartup();
            soundPlayer = new System.Media.SoundPlayer();
        }
        //连接
        internal static bool ConnectApplication(bool doc, bool dlga)
        {
            // Returns Apption.Connect's result unchanged; the two flags are passed straight
            // through.
            return Apption.Connect(doc, dlga);
        }
        internal static bool AlwaysTrue2() { return true; }
        internal static bool AlwaysFalse2() { return false; }
        //CAD窗口最小化
        internal static void MinimizeWindow()
        {
            Apption.MinWindow();
        }
        //CAD窗口最大化
        internal static void MaximizeWindow()
        {
            Apption.MaxWindow();
        }
        //语音合成
        internal static object SpeakTextAsync(object synthesizer, object text)
        {
            // SpeakAsync returns at once with the queued Prompt while speech continues in the
            // background; CancelSpeech stops the prompts queued this way.
            return ((System.Speech.Synthesis.SpeechSynthesizer)synthesizer).SpeakAsync((string)text);
        }
        internal static bool IsObjectValid(object value)
        {
            // Returns RunConfiguredSoundPrompt's result unchanged, so its meaning comes from that
            // method.
            return RunConfiguredSoundPrompt(value);
        }
        internal static void CancelSpeech(object synthesizer)
        {
            ((System.Speech.Synthesis.SpeechSynthesizer)synthesizer).SpeakAsyncCancelAll();
        }
        internal static object ConcatThreeStrings(object first, object second, object third)
        {
            // string.Concat treats a null argument as empty, so ("a", null, "b") gives "ab".
            return string.Concat((string)first, (string)second, (string)third);
        }
        internal static bool FileExists2(object path)
        {
            return System.IO.File.Exists((string)path);
        }
        /// <summary>
        /// Setting SoundLocation clears any sound already loaded, so set the location first, then
        /// LoadSoundAsync, then PlaySound.
        /// </summary>
        internal static void SetSoundLocation(object player, object location)
        {
            ((System.Media.SoundPlayer)player).SoundLocation = (string)location;
        }
        //异步
        internal static void LoadSoundAsync(object player)
        {
            ((System.Media.SoundPlayer)player).LoadAsync();
        }
        /// <summary>
        /// SoundPlayer.Play loads the file first if it has not been loaded yet, and throws if the
        /// location cannot be found.
        /// </summary>
        internal static void PlaySound(object player)
        {
            ((System.Media.SoundPlayer)player).Play();
        }
        internal static void PromptSelection(object selectionSet)
        {
            ((SelectionSet)selectionSet).SelectOnScreen();
        }
        /// <summary>
        /// filterTypes and filterData are passed as parallel arrays, so entry i of each array
        /// belongs to the same filter condition.
        /// </summary>
        internal static void PromptFilteredSelection(object selectionSet, object filterTypes, object filterData)
        {
            ((SelectionSet)selectionSet).SelectOnScreen((short[])filterTypes, (object[])filterData);
        }
        internal static double AbsoluteValue(double value)
        {
            return Math.Abs(value);
        }
        internal static double GetAngleFromXAxis(object startPoint, object endPoint)
        {
            return Utility.AngleFromXAxis((double[])startPoint, (double[])endPoint);
        }
        internal static int ParseInteger(object prompt)
        {
            return Utility.GetInteger((string)prompt);
        }
        internal static object GetUserString(bool allowSpaces, object prompt)
        {
            return Utility.GetString(allowSpaces, (string)prompt);
        }
        internal static bool AreStringsEqual2(object first, object second)
        {
            // Uses ordinal comparison; two nulls compare equal, and null never equals "".
            return (string)first == (string)second;
        }
        internal static object GetEntityByName(object prompt)
        {
            return Utility.GetEntity((string)prompt);
        }
        internal static object CreateTextStyle(object name)
        {
            return Document.AddTextStyle((string)name);
        }
        internal static void SetTextStyleFont(object textStyle, FontType font)
        {
            ((TextStyle)textStyle).Font = font;
        }
        internal static void SetTextStyleFontFile(object textStyle, object fontFile)
        {
            ((TextStyle)textStyle).FontFile = (string)fontFile;
        }
        internal static void SetTextStyleBigFontFile(object textStyle, object bigFontFile)
        {
            ((TextStyle)textStyle).BigFontFile = (string)bigFontFile;
        }
        internal static System.Windows.Forms.DialogResult ShowMessage2(object text, object caption, System.Windows.Forms.MessageBoxButtons buttons, System.Windows.Forms.MessageBoxIcon icon)
        {
            return System.Windows.Forms.MessageBox.Show((string)text, (string)caption, buttons, icon);
        }
        internal static void SetTextStyleWidth(object textStyle, double width)
        {
            ((TextStyle)textStyle).Width = width;
        }
        internal static void SetActiveTextStyle(object name)
        {
            Document.ActiveTextStyle((string)name);
        }
        /// <summary>
        /// string.Replace throws ArgumentException for an empty oldValue and ArgumentNullException
        /// for a null one; a null newValue removes each match, so ("a-b", "-", null) gives "ab".
        /// </summary>
        internal static object ReplaceText2(object text, object oldValue, object newValue)
        {
            return ((string)text).Replace((string)oldValue, (string)newValue);
        }
        internal static object AddLayer2(object name)
        {
            return Layers.Add((string)name);
        }
        internal static void SetLayerColor(object layer, int color)
        {
            ((Layer)layer).Color = color;
        }
        internal static void SetActiveLayer(object name)
        {
            Document.ActiveLayer((string)name);
        }
        internal static object GetLayerByIndex(int index)
        {
            return Layers.get_Item(index);
        }
        internal static void SetLayerOn(object layer, bool on)
        {
            ((Layer)layer).LayerOn = on;
        }
        internal static int GetLayerCount()
        {
            return Layers.Count;
        }
        internal static object GetLayerName2(object layer)
        {
            return ((Layer)layer).Name;
        }
        internal static object InvokeSelectionMethod(object first, object second)
        {
            return BuildSelectionSet(first, second);
        }
        internal static int GetSelectionCount(object selectionSet)
        {
            return ((SelectionSet)selectionSet).Count;
        }
        internal static object GetSelectionItem(object selectionSet, int index)
        {
            return ((SelectionSet)selectionSet)[index];
        }
        internal static object GetEntityLayer(object entity)
        {
            return ((Entity)entity).Layer;
        }
        internal static int GetSetCount(object set)
        {
            // Call this first to size the target array of CopySetTo.
            return ((HashSet<string>)set).Count;
        }
        /// <summary>
        /// Copies from index 0; if the array is shorter than the set, ArgumentException is thrown.
        /// The order of elements is unspecified.
        /// </summary>
        internal static void CopySetTo(object set, object array)
        {
            ((HashSet<string>)set).CopyTo((string[])array);
        }
        internal static void SetEntityColor(object entity, int color)
        {
            ((Entity)entity).Color = color;
        }
        internal static bool PlayFile(object name)
        {
            return BoFang((string)name);
        }
        internal static object GetTextString(object entity)
        {
            return ((Entity)entity).TextString;
        }
        internal static object TrimText(object text)
        {
            // Removes leading and trailing whitespace; combine it with IsStringEmpty, because "  "
            // is not empty until trimmed.
            return ((string)text).Trim();
        }
        internal static bool IsStringEmpty(object text)
        {
            // True for both null and "", so a null from GetTextString reads as empty.
            return string.IsNullOrEmpty((string)text);
        }
        internal static object ConcatTwoStrings(object first, object second)
        {
            return string.Concat((string)first, (string)second);
        }
        internal static bool RegexIsMatch(object input, object pattern)
        {
            return Regex.IsMatch((string)input, (string)pattern);
        }
        /// <summary>
        /// Returns a Match even when nothing matches; its Success is then false and its Value is
        /// "".
        /// </summary>
        internal static object RegexMatch(object input, object pattern)
        {
            return Regex.Match((string)input, (string)pattern);
        }
        /// <summary>
        /// Works for a Match, a Group or a Capture, since all of them derive from Capture.
        /// </summary>
        internal static object GetCaptureValue(object capture)
        {
            // A null capture throws NullReferenceException rather than giving an empty string.
            return ((Capture)capture).Value;
        }
        internal static object ConcatFourStrings(object first, object second, object third, object fourth)
        {
            return string.Concat((string)first, (string)second, (string)third, (string)fourth);
        }
        internal static object ParsePoint(object prompt)
        {
            return Utility.GetPoint((string)prompt);
        }
        internal static object PromptForPoint(object basePoint, object prompt)
        {
            return Utility.GetPoint(basePoint, (string)prompt);
        }
        internal static double SquareRoot(double value)
        {
            return Math.Sqrt(value);
        }
        internal static double MaxValue(double first, double second)
        {
            return Math.Max(first, second);
        }
        internal static object AddPolyline(object vertices)
        {
            return Document.AddLightWeightPolyline((double[])vertices);
        }
        internal static void SetConstantWidth(object entity, double width)
        {
            ((Entity)entity).ConstantWidth = width;
        }
        internal static void SetThickness(object entity, double thickness)
        {
            ((Entity)entity).Thickness = thickness;
        }
        internal static object CreateLine(object startPoint, object endPoint)
        {
            return Document.AddLine((double[])startPoint, (double[])endPoint);
        }
        internal static object CreateText(object text, object insertionPoint, double height)
        {
            return Document.AddText((string)text, (double[])insertionPoint, height);
        }
        internal static void SetRotation(object entity, double rotation)
        {
            ((Entity)entity).Rotation = rotation;
        }
        internal static object GetExtendedData(object entity, object appName)
        {
            return ((Entity)entity).GetXData((string)appName);
        }
        /// <summary>
        /// Uses each object's ToString and treats null as empty, so (3, "m") gives "3m".
        /// </summary>
        internal static object ConcatObjects(object first, object second)
        {
            return string.Concat(first, second);
        }
        internal static object GetCoordinates(object entity)
        {
            return ((Entity)entity).Coordinates;
        }
        internal static void RotateEntity(object entity, object basePoint, double angle)
        {
            ((Entity)entity).Rotate((double[])basePoint, angle);
        }
        /// <summary>
        /// Returns the argument's ToString, or "" when it is null.
        /// </summary>
        internal static object ConcatObject(object value)
        {
            return string.Concat(value);
        }
        internal static object GetTableColumns(object table)
        {
            return ((DataTable)table).Columns;
        }
        /// <summary>
        /// Resolves the integer token to a type handle through the resolver member; its result
        /// feeds GetTypeFromHandle to produce the Type passed to AddColumn.
        /// </summary>
        internal static RuntimeTypeHandle GetTypeHandleFromToken(int token)
        {
            return ModuleResolver.TokenResolver.nH5mLI0yJoitN(token);
        }
        internal static Type GetTypeFromHandle(RuntimeTypeHandle handle)
        {
            return Type.GetTypeFromHandle(handle);
        }
        internal static object AddColumn(object columns, object name, Type type)
        {
            // Throws DuplicateNameException if the collection already has a column with this name.
            return ((DataColumnCollection)columns).Add((string)name, type);
        }
        internal static object CreateRow(object table)
        {
            // The new row carries the table's schema but stays detached until AddRow puts it into
            // the table's Rows.
            return ((DataTable)table).NewRow();
        }
        internal static void SetRowValue(object row, object columnName, object value)
        {
            ((DataRow)row)[(string)columnName] = value;
        }
        internal static object GetInsertionPoint(object entity)
        {
            return ((Entity)entity).InsertionPoint;
        }
        internal static object GetGroupByIndex(object groups, int index)
        {
            return ((GroupCollection)groups)[index];
        }
        internal static void SetRowValueByIndex(object row, int index, object value)
        {
            ((DataRow)row)[index] = value;
        }
        internal static object GetTableRows(object table)
        {
            return ((DataTable)table).Rows;
        }
        internal static void AddRow(object rows, object row)
        {
            ((DataRowCollection)rows).Add((DataRow)row);
        }
        internal static object GetDefaultView(object table)
        {
            // The sort set through SetViewSort is kept on this shared default view, so it also
            // affects later reads through the same view.
            return ((DataTable)table).DefaultView;
        }
        internal static void SetViewSort(object view, object sort)
        {
            ((DataView)view).Sort = (string)sort;
        }
        internal static object ConvertViewToTable(object view)
        {
            // Copies the visible rows into a new table in view order; with sort "X ASC", rows with
            // X = 3, 1, 2 come out as 1, 2, 3.
            return ((DataView)view).ToTable();
        }
        internal static int GetCollectionCount(object collection)
        {
            // Works for both DataRowCollection and DataColumnCollection, since both derive from
            // InternalDataCollectionBase.
            return ((InternalDataCollectionBase)collection).Count;
        }
        internal static object GetRowByIndex(object rows, int index)
        {
            return ((DataRowCollection)rows)[index];
        }
        internal static object GetRowValueByIndex(object row, int index)
        {
            return ((DataRow)row)[index];
        }
        internal static bool StaticStringEquals(object first, object second)
        {
            return string.Equals((string)first, (string)second);
        }
        internal static void RemoveRowAt(object rows, int index)
        {
            ((DataRowCollection)rows).RemoveAt(index);
        }
        internal static double GetEntityHeight(object entity)
        {
            return ((Entity)entity).Height;
        }
        internal static object GetRowValue(object row, object columnName)
        {
            return ((DataRow)row)[(string)columnName];
        }
        internal static void DeleteEntity(object entity)
        {
            ((Entity)entity).Delete();
        }
        internal static double GetRotation(object entity)
        {
            return ((Entity)entity).Rotation;
        }
        internal static void SetEntityLayer(object entity, object layer)
        {
            ((Entity)entity).Layer = (string)layer;
        }
        internal static object CloneTable(object table)
        {
            // Copies only the schema, columns and constraints, and no rows, giving an empty table
            // shaped like the source.
            return ((DataTable)table).Clone();
        }
        internal static double Cosine(double angle)
        {
            // Math.Cos and Math.Sin take radians: Cosine(0) is 1 and Sine(Math.PI / 2) is 1.
            return Math.Cos(angle);
        }
        internal static double Sine(double angle)
        {
            return Math.Sin(angle);
        }
    }
}
