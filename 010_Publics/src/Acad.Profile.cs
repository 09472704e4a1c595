/*
 * Numbers profile groups and labels every row on the drawing. Rows are grouped by column 0, and
 * each row's column 7 is set to its group's row count. Each group head gets the next number from
 * trav_num. Each row then draws its number and its group count as two rotated texts. The return
 * value is the next unused number.
 */
using System;
using System.Data;
using ToCAD;

namespace Publics
{
    public partial class Acad : Methods
    {
        private int CreateProfileEntity(DataTable dt, string text_, int trav_num, int text_height, double text_scale)
        {
            AddLayer(StringTable.StringLookup.pIFxCpRCA9(13964), 4);
            var sort1 = StringTable.StringLookup.pIFxCpRCA9(13980);
            var sort2 = StringTable.StringLookup.pIFxCpRCA9(14002);
            if (text_ == StringTable.StringLookup.pIFxCpRCA9(14024))
            {
                AddLayer(StringTable.StringLookup.pIFxCpRCA9(14032), 1);
                sort1 = StringTable.StringLookup.pIFxCpRCA9(14048);
                sort2 = StringTable.StringLookup.pIFxCpRCA9(14070);
            }
            dt.DefaultView.Sort = StringTable.StringLookup.pIFxCpRCA9(14092) + sort1 + StringTable.StringLookup.pIFxCpRCA9(14114) + sort2;
            // Row 0 is read without a check, so an empty table throws; columns 6 and 7 are unboxed
            // as int, so they must hold Int32 values.
            var t = dt.DefaultView.ToTable();

            var key = t.Rows[0][0].ToString();
            // 10000 marks a group's first row so it can be numbered later.
            t.Rows[0][6] = 10000;
            t.Rows[0][7] = 1;
            var count = 1;
            for (var i = 1; i < t.Rows.Count; i++)
            {
                if (key != t.Rows[i][0].ToString())
                {
                    key = t.Rows[i][0].ToString();
                    t.Rows[i][6] = 10000;
                    t.Rows[i][7] = 1;
                    count = 1;
                }
                else
                {
                    count++;
                    t.Rows[i][7] = count;
                    // Only the latest row of a group keeps the running count. For a group of
                    // three, column 7 reads 0, 0, 3.
                    t.Rows[i - 1][7] = 0;
                }
            }

            // Walking backwards copies each group's final count onto its zeroed rows, so 0, 0, 3
            // becomes 3, 3, 3.
            for (var i = t.Rows.Count - 1; i >= 0; i--)
            {
                if ((int)t.Rows[i][7] <= 0)
                    t.Rows[i][7] = count;
                else
                    count = (int)t.Rows[i][7];
            }

            t.DefaultView.Sort = sort1 + StringTable.StringLookup.pIFxCpRCA9(14120) + sort2;
            var clone = t.DefaultView.ToTable();

            for (var i = 0; i < clone.Rows.Count; i++)
            {
                if ((int)clone.Rows[i][6] == 10000)
                {
                    clone.Rows[i][6] = trav_num;
                    trav_num++;
                }
            }
            // The first number after all group heads; this is what the method returns.
            var next_num = trav_num;

            clone.DefaultView.Sort = StringTable.StringLookup.pIFxCpRCA9(14126) + sort1 + StringTable.StringLookup.pIFxCpRCA9(14148) + sort2;
            var sorted = clone.DefaultView.ToTable();
            var pts = new double[3];

            for (var i = 0; i < sorted.Rows.Count; i++)
            {
                // Rows with zero or negative column 6 inherit the number of the numbered row above
                // them in this order.
                if ((int)sorted.Rows[i][6] <= 0)
                    sorted.Rows[i][6] = trav_num;
                else
                    trav_num = (int)sorted.Rows[i][6];

                var x = (double)sorted.Rows[i][1];
                var y = (double)sorted.Rows[i][2];
                var ang = (double)sorted.Rows[i][3];

                var text_ang = ang;
                // Angles just past π/2 up to 3π/2 are flipped by π, so the perpendicular offset
                // stays on one side. For example, both 0 and π give π/2.
                if (ang - 0.01 > Math.PI / 2 && ang <= 3 * Math.PI / 2)
                    text_ang -= Math.PI;
                text_ang += Math.PI / 2;

                pts[0] = x + Math.Cos(text_ang) * text_scale;
                pts[1] = y + Math.Sin(text_ang) * text_scale;
                currentEntity = (Entity)CreateText(trav_num + StringTable.StringLookup.pIFxCpRCA9(14154), pts, text_height);
                SetRotation(currentEntity, ang);

                // For trav_num 12 and height 5, this is (2+1)*(int)2.94 = 6 units along the angle.
                var shift = (trav_num.ToString().Length + 1) * (int)(text_height / 1.7);
                pts[0] += Math.Cos(ang) * shift;
                pts[1] += Math.Sin(ang) * shift;
                currentEntity = (Entity)CreateText(StringTable.StringLookup.pIFxCpRCA9(14160) + sorted.Rows[i][7].ToString() + StringTable.StringLookup.pIFxCpRCA9(14166), pts, text_height);
                SetRotation(currentEntity, ang);
                SetEntityColor(currentEntity, 6);
            }
            return next_num;
        }
    }

}
