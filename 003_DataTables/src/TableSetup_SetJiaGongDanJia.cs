/*
 * Builds a fixed table of twelve rows, each a ten-string array, and returns it as one JSON text.
 * The rows live only in the method body, so each call rebuilds the same list and serializes it
 * again, with no shared state and no required call order. The result is a JSON array of arrays,
 * with no field names.
 */
using System.Collections.Generic;
using System.Windows.Forms;
using System.Runtime.CompilerServices;
using System.Web.Script.Serialization;

 
namespace DataTables
{
    public partial class TableSetup
    {
		/// <summary>
		/// Takes no input and always returns the same twelve rows, in the order they are added
		/// below; changing a row means editing its literal here.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
        public static string SetJiaGongDanJia()
        {
            // Rows are positional, with no header row, so any reader of the JSON must index fields
            // by position; inserting or reordering a field within one row shifts every later
            // column for that row only.
            List<string[]> strList = new List<string[]>();
            // Every row holds exactly ten entries; the last one looks numeric but stays a string,
            // so "978.8" is emitted quoted in the JSON.
            strList.Add(new string[]
				{
					"17094",
					"17",
					"\\401/1-A\\",
					"\u57fa\u7247\u9501\u4ed3[XF]",
					"J103304",
					"1*Φ13.2mm L型圆头弯舌立镀本色",
					"F3.7*T5.2*Z10.0*Φ13.2",
					"Φ13.2改L型圆头弯舌立镀本色",
					"226000145002",
					"978.8"
				});
            strList.Add(new string[]
			{
				"17027",
				"14",
				"\\455-A\\",
				"\u57fa\u7247\u9501\u4ed3[QD]",
				"J103287",
				"1*Φ10.4 L拼弦圆镀洗黑",
				"Φ10.4*F3.75*7*T5.7*Z9.0",
				"Φ10.4 L拼弦圆镀洗黑",
				"226000124002",
				"851.2"
			});
            strList.Add(new string[]
				{
					"16988",
					"3",
					"\\453-A\\",
					"\u57fa\u7247\u9501\u4ed3[QU]",
					"J103285",
					"1*Φ10.4 L拼弦圆镀洗黑",
					"Φ10.4*F3.75*14*A3.75*B3.75",
					"Φ10.4 L拼弦圆镀洗黑",
					"226000125002",
					"854.4"
				});
            // Rows are not sorted by their first entry; the output keeps insertion order, for
            // example 17094, 17027, 16988, then 29314.
            strList.Add(new string[]
				{
					"29314",
					"1",
					"\\612-A\\",
					"\u57fa\u7247\u9501\u4ed3[XF]",
					"J103303",
					"1*Φ13.2mm L型圆头弯舌立镀本色",
					"F3.7*T5.2*Z10.0*Φ13.2",
					"Φ13.2改L型圆头弯舌立镀本色[满匹优惠]",
					"226000123002",
					"614.0"
				});
            strList.Add(new string[]
				{
					"29557",
					"1",
					"\\615\\",
					"\u57fa\u7247\u9501\u4ed3[QJ]",
					"J103283",
					"1*Φ10.4 L拼弦圆头镀洗黑",
					"Φ10.4*F3.75*20*Z10.96*C7.0",
					"Φ10.4 L拼弦圆头镀洗黑",
					"226000141002",
					"820.8"
				});
            strList.Add(new string[]
				{
					"29554",
					"1",
					"\\613-A\\",
					"\u57fa\u7247\u9501\u4ed3[QJ]",
					"J103286",
					"1*Φ10.4 L拼弦圆头镀洗黑",
					"Φ10.4*F3.75*20*Z10.96*C7.0",
					"Φ10.4 L拼弦圆头镀洗黑[满匹优惠]",
					"226000142002",
					"384.8"
				});
            strList.Add(new string[]
				{
					"17026",
					"3",
					"\\456-A\\",
					"\u57fa\u7247\u9501\u4ed3[QU]",
					"J103291",
					"1*Φ10.4 L拼弦圆镀洗黑",
					"Φ10.4*F3.75*14*A3.75*B3.75",
					"Φ10.4 L拼弦圆镀洗黑",
					"226000136002",
					"871.8"
				});
            strList.Add(new string[]
                {
                    "17093",
                    "17",
                    "\\400/1-A\\",
                    "\u57fa\u7247\u9501\u4ed3[XF]",
                    "J103318",
                    "1*Φ13.2mm L型圆头弯舌立镀本色",
                    "F3.7*T5.2*Z10.0*Φ13.2",
                    "Φ13.2改L型圆头弯舌立镀本色",
                    "226000146002",
                    "869.6"
                });
            strList.Add(new string[]
				{
					"29195",
					"1",
					"\\457-A\\",
					"\u57fa\u7247\u9501\u4ed3[QY]",
					"J103290",
					"1*Φ10.4 L拼弦圆头镀洗黑",
					"Φ10.4*F3.75*20*Z10.96",
					"Φ10.4 L拼弦圆头镀洗黑[满匹优惠]",
					"226000122002",
					"444.4"
				});
            strList.Add(new string[]
				{
					"29198",
					"1",
					"\\454-A\\",
					"\u57fa\u7247\u9501\u4ed3[QY]",
					"J103284",
					"1*Φ10.4 L拼弦圆头镀洗黑",
					"Φ10.4*F3.75*20*Z10.96",
					"Φ10.4 L拼弦圆头镀洗黑",
					"226000115002",
					"520.4"
				});
            strList.Add(new string[]
				{
					"29560",
					"1",
					"\\458-A\\",
					"\u57fa\u7247\u9501\u4ed3[QJ]",
					"J103289",
					"1*Φ10.4 L拼弦圆头镀洗黑",
					"Φ10.4*F3.75*20*Z10.96*C7.0",
					"Φ10.4 L拼弦圆头镀洗黑",
					"226000131002",
					"736.0"
				});
            strList.Add(new string[]
				{
					"16815",
					"3",
					"\\403\\",
					"\u57fa\u7247\u9501\u4ed3[QU]",
					"J101036",
					"1*Φ10.4 L拼弦圆镀洗黑",
					"Φ10.4*F3.75*14*A3.75*B3.75",
					"Φ10.4 L拼弦圆镀洗黑[满匹优惠]",
					"226000116002",
					"577.2"
				});
            JavaScriptSerializer serializer = new JavaScriptSerializer();
            // The serializer's default length cap would throw an InvalidOperationException on
            // output longer than that cap; raising it to int.MaxValue removes that limit for
            // larger tables.
            serializer.MaxJsonLength = int.MaxValue;
            // Backslashes in the third entry are escaped in the output, so the C# literal
            // "\\401/1-A\\" appears in the JSON as "\\401/1-A\\".
            string result = serializer.Serialize(strList);
            return result;
        }
    }
}
