/*
 * Scans a selection for entities whose object name matches one of four looked-up names and whose
 * third coordinate exceeds 90, and splits them by whether the coordinate on the `direction` axis
 * is below `threshold` into a first and a second size. Each match is then deleted, or moved to an
 * axis-specific layer and recolored. The ref `mode` both picks how missing sizes are filled and,
 * from mode 10, is rewritten to report which sides were found. DrawPolyLine adds a widened
 * polyline tagged with six extended-data strings and keeps it in CurrentPolyline.
 */
using System.Runtime.CompilerServices;
using System.Management;
using System.IO.Compression;
using System.Web;
using ICSharpCode.SharpZipLib.Zip;
using ToCAD;
using Microsoft.VisualBasic;

namespace Publics
{
    public partial class Acad : Methods
    {
        [MethodImpl(MethodImplOptions.NoInlining)]
        private int[] CalculateLabelPlacement(SelectionSet selection, ref double[] points, int direction, double threshold, ref int mode, int defaultSize, string sizeText, int color, bool deleteEntities)
        {
            // result[0] returns firstSize and result[1] returns secondSize.
            int[] result = new int[2];
            int firstSize = 0;
            int secondSize = 0;
            // Mode 22 skips the scan, and none of the later branches handle 22, so it returns {0,
            // 0}.
            if (mode != 22)
            {
                for (int index = 0; index < GetSelectionCount(selection); index++)
                {
                    // Any exception for an item, such as a failed cast to Entity, is swallowed, so
                    // that item is skipped and the loop goes on.
                    try
                    {
                        object item = GetSelectionItem(selection, index);
                        var name = GetObjectName(item);
                        if (!AreStringsEqual2(name, StringTable.StringLookup.pIFxCpRCA9(18022))
                            && !AreStringsEqual2(name, StringTable.StringLookup.pIFxCpRCA9(18042))
                            && !AreStringsEqual2(name, StringTable.StringLookup.pIFxCpRCA9(18064))
                            && !AreStringsEqual2(name, StringTable.StringLookup.pIFxCpRCA9(18108)))
                        {
                            continue;
                        }

                        double[] coordinates = ComputeEntityCoordinates((Entity)item);
                        // The negated comparison also skips a NaN third coordinate.
                        if (!(coordinates[2] > 90d))
                        {
                            continue;
                        }

                        // direction indexes coordinates, so it must be 0 or 1. When several items
                        // fall on the same side, the last one processed sets that side's size.
                        if (coordinates[direction] < threshold)
                        {
                            firstSize = ceiling(coordinates[2], 5);
                            if (mode == 10)
                            {
                                // Only one axis is offset, by entity height plus 150. For example,
                                // with direction 0, coordinates (100, 200) and height 50,
                                // points[0] is 100 and points[1] is 400. With direction 1, x moves
                                // left and y is kept.
                                points[0] = coordinates[0] - (GetEntityHeight((Entity)item) + 150d) * direction;
                                points[1] = coordinates[1] + (GetEntityHeight((Entity)item) + 150d) * (1 - direction);
                            }
                        }
                        else
                        {
                            secondSize = ceiling(coordinates[2], 5);
                            if (mode == 10)
                            {
                                points[2] = coordinates[0] - (GetEntityHeight((Entity)item) + 150d) * direction;
                                points[3] = coordinates[1] + (GetEntityHeight((Entity)item) + 150d) * (1 - direction);
                            }
                        }

                        // Every item that gets this far is either removed or kept on a layer
                        // chosen by direction with the given color.
                        if (deleteEntities)
                        {
                            DeleteEntity(item);
                        }
                        else
                        {
                            if (direction == 0)
                            {
                                SetEntityLayer(item, StringTable.StringLookup.pIFxCpRCA9(18152));
                            }
                            else
                            {
                                SetEntityLayer(item, StringTable.StringLookup.pIFxCpRCA9(18170));
                            }

                            SetEntityColor(item, color);
                        }
                    }
                    catch
                    {
                    }
                }
            }

            if (mode == 11)
            {
                if (firstSize != 0 || secondSize != 0)
                {
                    // With only one side found, its size is used for both sides, halved when it
                    // exceeds the larger span of points minus 400. For example, with points (0, 0,
                    // 1000, 300) and size 800, the limit is 600, so both become 400. Points come
                    // from the caller here, because the scan writes them only in mode 10.
                    if (firstSize == 0 || secondSize == 0)
                    {
                        firstSize = MaxValue(firstSize, secondSize);
                        double width = AbsoluteValue(points[2] - points[0]);
                        double height = AbsoluteValue(points[3] - points[1]);
                        double limit = (width > height ? width : height) - 400d;
                        if (firstSize > limit)
                        {
                            firstSize /= 2;
                        }

                        secondSize = firstSize;
                    }
                }
                else
                {
                    // With nothing found, a non-empty sizeText replaces defaultSize, halved by
                    // integer division, so "75" gives 37 for both sides.
                    if (IsStringDifferent(sizeText, ""))
                    {
                        defaultSize = ParseInt2(sizeText) / 2;
                    }

                    firstSize = defaultSize;
                    secondSize = firstSize;
                }
            }
            else if (mode == 12 && firstSize == 0)
            {
                if (IsStringDifferent(sizeText, ""))
                {
                    defaultSize = ParseInt2(sizeText);
                }

                firstSize = defaultSize;
            }
            else if (mode == 21 && secondSize == 0)
            {
                if (IsStringDifferent(sizeText, ""))
                {
                    defaultSize = ParseInt2(sizeText);
                }

                secondSize = defaultSize;
            }
            else if (mode == 10)
            {
                // Mode 10 returns the sizes as found and reports through mode whether both sides
                // (11), only the first (12), only the second (21) or neither (22) were found.
                if (firstSize > 0 && secondSize > 0)
                {
                    mode = 11;
                }
                else if (firstSize != 0)
                {
                    mode = 12;
                }
                else if (secondSize != 0)
                {
                    mode = 21;
                }
                else
                {
                    mode = 22;
                }
            }

            result[0] = firstSize;
            result[1] = secondSize;
            return result;
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public void DrawPolyLine(double[] pl, int zdkj, string layerName, double width, string[] arr)
        {
            // Nothing is drawn when the lookup check fails.
            if (!StringTable.StringLookup.VhwxoZCsC4(332))
            {
                return;
            }

            if (IsStringDifferent(layerName, ""))
            {
                SetActiveLayer(layerName);
            }

            // The new polyline stays in CurrentPolyline after the call.
            CurrentPolyline = (Entity)AddPolyline(pl);
            SetConstantWidth(CurrentPolyline, width);
            Entity o = CurrentPolyline;
            string r = StringTable.StringLookup.pIFxCpRCA9(18188);
            // Each of arr's first six strings is paired with DXF group code 1000, an extended-data
            // string, so arr needs at least six entries or indexing throws before SetXData runs.
            object[] i = new object[] { 1000, arr[0], 1000, arr[1], 1000, arr[2], 1000, arr[3], 1000, arr[4], 1000, arr[5] };
            SetXData(o, r, i);
        }
    }
}
