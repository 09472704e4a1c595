/*
 * Pairs text entities from a CAD selection and merges each pair into one text. Texts are sorted
 * into two lists by two regular expressions. Each text in the first list looks for the first text
 * in the second list that has the same rotation and whose truncated insertion point lies inside a
 * box sized from its height and placed by the chosen search range. The pair's texts fill the
 * output template, the result is written to one entity, and the other entity is deleted. The
 * form's progress bar and label advance once per first-list text.
 */
using System;
using System.Collections;
using System.Drawing;
using System.Windows.Forms;
using ToCAD;

namespace Publics
{
    /// <summary>
    /// 描述： CAD常用的操作方法
    /// </summary>
   
    public partial class Acad : Methods 
    {
        #region 批量匹配属性  
        /// <summary>
        /// 描述：批量匹配属性
        /// </summary>
        /// <param name="progressBar1"></param>
        /// <param name="label1"></param>
        /// <param name="reg1">选择比较属性1</param>
        /// <param name="reg2">选择比较属性2</param>
        /// <param name="juxing">查找范围</param>
        /// <param name="geshi">输出格式</param>
        public void MergeRebarAnnotations(ProgressBar progressBar1,
                                    Label label1,
                                    string reg1,
                                    string reg2,
                                    string juxing,
                                    string geshi)
        {
            PlayFile(StringTable.StringLookup.pIFxCpRCA9(15564));
            // The selection set returned here is the only source of entities; both lists hold
            // items taken from it.
            ToCAD.SelectionSet re = (ToCAD.SelectionSet)InvokeSelectionMethod(StringTable.StringLookup.pIFxCpRCA9(15576), "");
            System.Collections.ArrayList arrZ = new ArrayList();
            System.Collections.ArrayList arrY = new ArrayList();
            int i = 0;
            // Each entity is tested against reg1 first and, on a match, goes only into arrZ, so a
            // text matching both patterns is never a partner; texts matching neither are left
            // untouched.
            for (; i < GetSelectionCount(re); i++)
            {
                // currentEntity is a class field rather than a local, so after this loop it still
                // holds the last selected item.
                currentEntity = (ToCAD.Entity)GetSelectionItem(re, i);
                if (RegexIsMatch(GetTextString(currentEntity), reg1))
                {
                    arrZ.Add(GetSelectionItem(re, i));
                    continue;
                }
                if (RegexIsMatch(GetTextString(currentEntity), reg2))
                {
                    arrY.Add(GetSelectionItem(re, i));
                }
            }
            // The first character of geshi chooses which entity of a pair keeps the merged text;
            // only the rest is used as the template.
            string first = (string)SubstringRange(geshi, 0, 1);
            geshi = (string)SubstringFrom(geshi, 1);
            // One progress step per arrZ item, whether or not a partner is found.
            progressBar1.Maximum = arrZ.Count;
            progressBar1.Value = 0;
            // Declared once outside both loops: if juxing matches none of the branches for an
            // angle, the box from an earlier pass is reused, and a box that has never been set is
            // empty and contains no point.
            Rectangle rect = new Rectangle();
            for (i = 0; i < arrZ.Count; i++)
            {
                try
                {
                    ToCAD.Entity _entity;
                    _entity = new ToCAD.Entity(arrZ[i]);
                    double height = GetEntityHeight(_entity);
                    // Rotation is kept as a double, so partners must agree exactly.
                    double angle = GetRotation(_entity);
                    double[] point = (double[])GetInsertionPoint(_entity);
                    // Partners are scanned in list order and the first that passes both tests
                    // wins, so among several candidates in the box the earliest selected is used.
                    for (int j = 0; j < arrY.Count; j++)
                    {
                        ToCAD.Entity other = (ToCAD.Entity)arrY[j];
                        double otherAngle = GetRotation(other);
                        if (otherAngle != angle)
                        {
                            continue;
                        }
                        // Angles below about 0.785 or above about 5.498 use the first three boxes,
                        // which are wider than tall; every other angle uses boxes that are taller
                        // than wide.
                        if (angle < 0.7853981633974483 || angle > 5.497787143782138)
                        {
                            if (AreStringsEqual2(juxing, StringTable.StringLookup.pIFxCpRCA9(15588)))
                            {
                                // Coordinates and sizes are cut to whole drawing units. For
                                // example, with height 2.5 and point (10.7, 4.2) this gives X=8,
                                // Y=4, Width=7, Height=5; the height is multiplied before
                                // truncating.
                                rect.X = (int)(point[0] - height * 1d);
                                rect.Y = (int)point[1];
                                rect.Width = (int)(height * 3d);
                                rect.Height = (int)(height * 2d);
                            }
                            else if (AreStringsEqual2(juxing, StringTable.StringLookup.pIFxCpRCA9(15604)))
                            {
                                rect.X = (int)point[0];
                                rect.Y = (int)(point[1] - height / 2d);
                                rect.Width = (int)(height * 2d);
                                rect.Height = (int)height;
                            }
                            else if (AreStringsEqual2(juxing, StringTable.StringLookup.pIFxCpRCA9(15620)))
                            {
                                rect.X = (int)(point[0] - height * 6d);
                                rect.Y = (int)(point[1] - height / 2d);
                                rect.Width = (int)(height * 6d);
                                rect.Height = (int)height;
                            }
                        }
                        else
                        {
                            if (AreStringsEqual2(juxing, StringTable.StringLookup.pIFxCpRCA9(15636)))
                            {
                                // With height 2.5 and point (10.7, 4.2) this gives X=5, Y=1,
                                // Width=5, Height=7.
                                rect.X = (int)(point[0] - height * 2d);
                                rect.Y = (int)(point[1] - height * 1d);
                                rect.Width = (int)(height * 2d);
                                rect.Height = (int)(height * 3d);
                            }
                            else if (AreStringsEqual2(juxing, StringTable.StringLookup.pIFxCpRCA9(15652)))
                            {
                                rect.X = (int)(point[0] - height / 2d);
                                rect.Y = (int)point[1];
                                rect.Width = (int)height;
                                rect.Height = (int)(height * 2d);
                            }
                            else if (AreStringsEqual2(juxing, StringTable.StringLookup.pIFxCpRCA9(15668)))
                            {
                                rect.X = (int)(point[0] - height / 2d);
                                rect.Y = (int)(point[1] - height * 6d);
                                rect.Width = (int)height;
                                rect.Height = (int)(height * 6d);
                            }
                        }
                        double[] otherPoint = (double[])GetInsertionPoint(other);
                        // The partner's point is truncated too; Rectangle.Contains includes the
                        // left and top edges but excludes the right and bottom, so a point exactly
                        // at X+Width is outside.
                        if (!rect.Contains((int)otherPoint[0], (int)otherPoint[1]))
                        {
                            continue;
                        }
                        // The template is filled in three passes: one placeholder takes this
                        // entity's text, one takes the partner's, and a third is swapped for a
                        // fixed string.
                        string str = (string)ReplaceText2(geshi, StringTable.StringLookup.pIFxCpRCA9(15684), GetTextString(_entity));
                        str = (string)ReplaceText2(str, StringTable.StringLookup.pIFxCpRCA9(15690), GetTextString(other));
                        str = (string)ReplaceText2(str, StringTable.StringLookup.pIFxCpRCA9(15696), StringTable.StringLookup.pIFxCpRCA9(15702));
                        // If the switch character matches, the arrZ entity keeps the result and
                        // the partner is deleted; any other character does the reverse.
                        if (AreStringsEqual2(first, StringTable.StringLookup.pIFxCpRCA9(15708)))
                        {
                            SetTextString(_entity, str);
                            DeleteEntity(other);
                        }
                        else
                        {
                            SetTextString(other, str);
                            DeleteEntity(_entity);
                        }
                        // Removing the partner from arrY keeps a deleted or rewritten entity from
                        // being paired again by a later arrZ item; the break follows at once, so
                        // the shifted indexes are never walked.
                        RemoveListItemAt(arrY, j);
                        break;
                    }
                }
                catch (System.Exception ex)
                {
                    // A failure is shown and the loop goes on, so the label and progress bar still
                    // advance for this item.
                    ShowMessage(GetExceptionMessage(ex));
                }
                // The label is set before the increment, so it shows how many items were finished
                // before this one.
                label1.Text = StringTable.StringLookup.pIFxCpRCA9(15714) + GetProgressMaximum(progressBar1) +
                StringTable.StringLookup.pIFxCpRCA9(15720) + GetProgressValue(progressBar1);
                progressBar1.Value = GetProgressValue(progressBar1) + 1;
            }
            // Replaces the counter text once every arrZ item has been handled.
            label1.Text = StringTable.StringLookup.pIFxCpRCA9(15740);
        }
        #endregion
    }
}
