/*
 * Collects embedded-column dimensions in a drawing, either from points the user picks or from
 * entities the user selects, whose parsed values are rounded and summed. In each method the boo
 * flag chooses between these two paths, and dybl scales picked distances before they are passed to
 * ceiling with 5. When a selected entity's value rounds to zero or less, gj2 receives a lookup
 * string and that value is skipped, except in the first selection of PickEmbeddedColumnSize_wg,
 * which adds every value. Results leave through ref parameters, and several of them add onto
 * whatever the caller passed in rather than replacing it.
 */
using System.Windows.Forms;
using System.Web.UI;
using System.Runtime.CompilerServices;
using ToCAD;
namespace Publics
{
    public partial class Acad : Methods
    {
        /// <summary>
        /// Fills jiemian with two side sizes, smaller first; bx and by are local and start at zero,
        /// so they never include caller values.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public void PickEmbeddedColumnSize_wg(ref string gj2, ref string jiemian, bool boo, float dybl)
        {
            int bx = 0, by = 0;
            SelectionSet sst = null;
            int count = 0;
            if (boo)
            {
                // All three start null so a cancelled pick is detected below; if the first or
                // second pick fails, wz or wz2 stays null and both sides stay zero.
                double[] wz = null, wz2 = null, wz3 = null;
                // A failure in any pick ends the sequence, and the points already taken still
                // count.
                try
                {
                    wz = ClickSelectPoint(StringTable.StringLookup.pIFxCpRCA9(20804));
                    wz2 = ClickSelectPoint(wz, StringTable.StringLookup.pIFxCpRCA9(20826));
                    wz3 = ClickSelectPoint(wz2, StringTable.StringLookup.pIFxCpRCA9(20848));
                }
                catch
                {
                }
                // With all three points, bx is the larger axis extent from the first point to the
                // second, and by is the larger from the second to the third; for example, wz
                // (0,0), wz2 (100,20) and dybl 1 give dx from 100 and dy from 20, and bx takes the
                // larger result.
                if (wz3 != null)
                {
                    int dx = ceiling(AbsoluteValue(wz[0] - wz2[0]) * dybl, 5);
                    int dy = ceiling(AbsoluteValue(wz[1] - wz2[1]) * dybl, 5);
                    bx = MaxValue(dx, dy);
                    dx = ceiling(AbsoluteValue(wz3[0] - wz2[0]) * dybl, 5);
                    dy = ceiling(AbsoluteValue(wz3[1] - wz2[1]) * dybl, 5);
                    by = MaxValue(dx, dy);
                }
                else if (wz != null && wz2 != null)
                {
                    // With only two points, both sides come from that one pair: the x extent for
                    // bx and the y extent for by.
                    bx = ceiling(AbsoluteValue(wz[0] - wz2[0]) * dybl, 5);
                    by = ceiling(AbsoluteValue(wz[1] - wz2[1]) * dybl, 5);
                }
            }
            else
            {
                PlayFile(StringTable.StringLookup.pIFxCpRCA9(20682));
                sst = (SelectionSet)InvokeSelectionMethod(StringTable.StringLookup.pIFxCpRCA9(20696), "");
                count = GetSelectionCount(sst);
                for (int i = 0; i < count; i++)
                {
                    // No sign check here, unlike the second selection.
                    bx += (int)RoundValue(ParseEntityValue((Entity)GetSelectionItem(sst, i)));
                }
                PlayFile(StringTable.StringLookup.pIFxCpRCA9(20740));
                sst = (SelectionSet)InvokeSelectionMethod(StringTable.StringLookup.pIFxCpRCA9(20754), "");
                count = GetSelectionCount(sst);
                for (int i = 0; i < count; i++)
                {
                    int size = (int)RoundValue(ParseEntityValue((Entity)GetSelectionItem(sst, i)));
                    // A non-positive value marks gj2 and is left out of by.
                    if (size <= 0)
                    {
                        gj2 = StringTable.StringLookup.pIFxCpRCA9(20798);
                    }
                    else
                    {
                        by += size;
                    }
                }
            }
            // The pair is ordered so the smaller side is written first, and each branch uses its
            // own separator lookup string.
            if (bx <= by)
            {
                jiemian = (string)ConcatThree2(bx, StringTable.StringLookup.pIFxCpRCA9(20876), by);
            }
            else
            {
                jiemian = (string)ConcatThree2(by, StringTable.StringLookup.pIFxCpRCA9(20870), bx);
            }
        }
        /// <summary>
        /// Averages the lengths of up to twenty picked segments into Xcc, draws each segment,
        /// raises gs to the segment count, then sets Ycc from two picks or adds selected values to
        /// it.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public void PickEmbeddedColumnSize_ng(ref string gj2, ref int Xcc, ref int Ycc, ref int gs, int lx, bool boo, float dybl)
        {
            int picks = 0;
            double[] wz = null, wz3 = null;
            try
            {
                // The loop exits only after twenty passes or on an exception from a pick, which is
                // caught below, so picks holds the number of completed pairs.
                for (int i = 0; i < 20; i++)
                {
                    string prompt;
                    if (lx == 4)
                    {
                        prompt = StringTable.StringLookup.pIFxCpRCA9(20898);
                    }
                    else
                    {
                        prompt = StringTable.StringLookup.pIFxCpRCA9(20882);
                    }
                    wz = (double[])ParsePoint(prompt);
                    PlayFile(StringTable.StringLookup.pIFxCpRCA9(20916));
                    wz3 = (double[])PromptForPoint(wz, "");
                    PlayFile(StringTable.StringLookup.pIFxCpRCA9(20928));
                    // These extents are not multiplied by dybl, unlike the picks later in this
                    // file.
                    double dx = AbsoluteValue(wz[0] - wz3[0]);
                    double dy = AbsoluteValue(wz[1] - wz3[1]);
                    // picks is incremented before the segment is drawn, so a pair whose line fails
                    // to draw is still counted.
                    Xcc = Xcc + (int)MaxValue(dx, dy);
                    picks++;
                    double[] pws = new double[4];
                    pws[0] = wz[0];
                    pws[1] = wz[1];
                    pws[2] = wz3[0];
                    pws[3] = wz3[1];
                    DrawPolyLine("", pws, 30f, -1, -1f);
                }
            }
            catch
            {
            }
            // With no completed pair, every ref value is returned unchanged.
            if (picks == 0)
            {
                return;
            }
            // Integer division of the incoming Xcc plus each extent; starting from 0 with extents
            // 100, 110 and 121 gives 331 / 3 = 110.
            Xcc = Xcc / picks;
            // gs is only raised, never lowered.
            if (picks > gs)
            {
                gs = picks;
            }
            // Exceptions from these two picks are not caught here, so they reach the caller after
            // Xcc and gs have already been updated.
            if (boo)
            {
                wz = ClickSelectPoint(StringTable.StringLookup.pIFxCpRCA9(21002));
                wz3 = ClickSelectPoint(wz, StringTable.StringLookup.pIFxCpRCA9(21024));
                int n6s = ceiling(AbsoluteValue(wz[0] - wz3[0]) * dybl, 5);
                int n7s = ceiling(AbsoluteValue(wz[1] - wz3[1]) * dybl, 5);
                // In this branch Ycc is replaced, while the selection branch adds onto its
                // incoming value.
                Ycc = MaxValue(n6s, n7s);
            }
            else
            {
                PlayFile(StringTable.StringLookup.pIFxCpRCA9(20940));
                SelectionSet sst = (SelectionSet)InvokeSelectionMethod(StringTable.StringLookup.pIFxCpRCA9(20952), "");
                int count = GetSelectionCount(sst);
                for (int i = 0; i < count; i++)
                {
                    int size = (int)RoundValue(ParseEntityValue((Entity)GetSelectionItem(sst, i)));
                    if (size <= 0)
                    {
                        gj2 = StringTable.StringLookup.pIFxCpRCA9(20996);
                    }
                    else
                    {
                        Ycc = Ycc + size;
                    }
                }
            }
        }
        /// <summary>
        /// Recolours each selected entity and adds one to gs per entity, then sets cd from two
        /// picks or adds selected values onto cd.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public void PickEmbeddedColumnSize_lg(ref string gj2, ref int cd, ref int gs, int color, bool boo, float dybl)
        {
            PlayFile(StringTable.StringLookup.pIFxCpRCA9(21046));
            SelectionSet sst = (SelectionSet)InvokeSelectionMethod(StringTable.StringLookup.pIFxCpRCA9(21058), "");
            int count = GetSelectionCount(sst);
            for (int i = 0; i < count; i++)
            {
                SetEntityColor(GetSelectionItem(sst, i), color);
                gs = gs + 1;
            }
            if (boo)
            {
                double[] wz = ClickSelectPoint(StringTable.StringLookup.pIFxCpRCA9(21154));
                double[] wz3 = ClickSelectPoint(wz, StringTable.StringLookup.pIFxCpRCA9(21172));
                int tol = ceiling(AbsoluteValue(wz[0] - wz3[0]) * dybl, 5);
                int n2 = ceiling(AbsoluteValue(wz[1] - wz3[1]) * dybl, 5);
                // Replaces cd outright; the selection branch below instead accumulates onto the
                // caller's cd.
                cd = MaxValue(tol, n2);
            }
            else
            {
                PlayFile(StringTable.StringLookup.pIFxCpRCA9(21092));
                sst = (SelectionSet)InvokeSelectionMethod(StringTable.StringLookup.pIFxCpRCA9(21104), "");
                count = GetSelectionCount(sst);
                for (int i = 0; i < count; i++)
                {
                    int n9 = (int)RoundValue(ParseEntityValue((Entity)GetSelectionItem(sst, i)));
                    if (n9 <= 0)
                    {
                        gj2 = StringTable.StringLookup.pIFxCpRCA9(21148);
                    }
                    else
                    {
                        cd = cd + n9;
                    }
                }
            }
        }
    }
}
