/*
 * Turns a list of string rows into seven static lookup tables, each keyed by the row's first
 * column and holding one of columns 1 to 7. A null list is replaced by a built-in default table.
 * That table, or a list whose rows had to be widened to eight columns, is serialized to JSON into
 * Llzl. The hashtables are rebuilt from scratch on every call, so any earlier contents are
 * discarded.
 */
using System;
using System.Collections.Generic;
using System.Collections;
using System.Windows.Forms;
using System.Web.Script.Serialization;


namespace DataTables
{
    public partial class TableSetup
    {

        //钢筋重量表
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public static void gangjinzhongliang(List<String[]> lis)
        {
            // With no input, the default rows are loaded and their JSON is stored, so Llzl matches
            // the table actually used.
            if (lis == null)
            {
                lis = new List<string[]>();
                lis.Add(new string[] { "12", "0.622", "60", "12.000", "0.888", "100", "A", "0" });
                lis.Add(new string[] { "12.5", "0.675", "60", "12.500", "0.833", "100", "A", "0" });
                lis.Add(new string[] { "14", "0.888", "60", "14.000", "0.773", "100", "A", "0" });
                lis.Add(new string[] { "15", "1.04", "60", "15.000", "0.746", "100", "A", "0" });
                lis.Add(new string[] { "15.5", "1.12", "60", "15.500", "0.732", "100", "A", "0" });
                lis.Add(new string[] { "15.7", "1.146", "60", "15.700", "0.728", "100", "A", "0" });
                lis.Add(new string[] { "15.8", "1.16", "60", "15.800", "0.727", "100", "A", "0" });
                lis.Add(new string[] { "17", "1.36", "60", "17.000", "0.699", "100", "A", "0" });
                lis.Add(new string[] { "17.2", "1.388", "60", "17.200", "0.697", "100", "A", "0" });
                lis.Add(new string[] { "17.7", "1.458", "60", "17.700", "0.692", "100", "A", "0" });
                lis.Add(new string[] { "18", "1.5", "60", "18.000", "0.689", "100", "A", "0" });
                lis.Add(new string[] { "19", "1.65", "60", "19.000", "0.681", "100", "A", "0" });

                JavaScriptSerializer ser = new JavaScriptSerializer();
                // Lifts the serializer's default length limit so a large table serializes without
                // throwing.
                ser.MaxJsonLength = int.MaxValue;
                Llzl = ser.Serialize(lis);
            }

            Has_gjzl = new Hashtable();
            Has_gkcd = new Hashtable();
            Has_lgwg = new Hashtable();
            Has_bjwg = new Hashtable();
            Has_jsdkj = new Hashtable();
            Has_gjsh = new Hashtable();
            Has_yccd = new Hashtable();

            if (lis.Count > 0)
            {
                String[] s = lis[0];
                // Only the first row's width is checked; when it is short, every row is copied
                // into a new eight-slot array.
                if (s.Length < 8)
                {
                    for (int i = 0; i < lis.Count; i++)
                    {
                        String[] ss = new String[8];
                        String[] sss = lis[i];
                        for (int j = 0; j < sss.Length; j++)
                        {
                            ss[j] = sss[j];
                        }
                        // Column 7 of a widened row is set to "0", and the list is then
                        // reserialized so Llzl holds the widened rows.
                        ss[7] = "0";
                        lis[i] = ss;
                    }

                    JavaScriptSerializer ser = new JavaScriptSerializer();
                    ser.MaxJsonLength = int.MaxValue;
                    Llzl = ser.Serialize(lis);
                }

            }
            for (int i = 0; i < lis.Count; i++)
            {
                String[] s = lis[i];
                // Hashtable.Add throws on a repeated key, so every first-column value must be
                // unique; for example, the default row "12" gives Has_gjzl["12"] = "0.622".
                Has_gjzl.Add(s[0], s[1]);
                Has_gkcd.Add(s[0], s[2]);
                Has_lgwg.Add(s[0], s[3]);
                Has_bjwg.Add(s[0], s[4]);
                Has_jsdkj.Add(s[0], s[5]);
                // A blank or whitespace-only column 6 is stored as "A".
                Has_gjsh.Add(s[0], s[6].Trim() == "" ? "A" : s[6]);
                Has_yccd.Add(s[0], s[7]);
            }


        }
    }
}
