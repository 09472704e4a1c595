/*
 * Plans how to cut pieces of given lengths and counts from stock bars of one or two lengths, and
 * returns the plan as a DataTable. LastFunction parses the bar length or lengths and sends one
 * length to 计算 or two to 计算双根. Both read each source row into a model. Name holds a length that is
 * compared with and divided into the bar length, and Num holds a count that later stages use up.
 * Stages run in order: pieces exactly as long as a bar, pairs that add up exactly to a bar, then
 * whole bars of one piece type, with each offcut filled greedily by 查找余料. All stages share the
 * same model objects, so each stage only sees the counts that earlier stages left. Working rows
 * grow extra (length, count) column pairs as needed, and a final pass joins those pairs into one
 * text column per row.
 */
using System.Collections.Generic;
using System.Data;
using System.Linq;

namespace DataTables
{
    public class Comp
    {
        private System.Data.DataTable 临时表;

        public Comp()
        {
            临时表 = new System.Data.DataTable();
        }

        /// <summary>
        /// Reads values as one or two integers separated by '/'. An empty part is replaced by a
        /// string from Y1F3i8yoos before int.Parse, and a missing second part leaves 长度2 at 0. Text
        /// that is not an integer makes int.Parse throw. Type is only passed on to 计算双根, where it
        /// breaks ties between the two bars.
        /// </summary>
        public System.Data.DataTable LastFunction(System.Data.DataTable DataSource, string values, string Type)
        {
            System.Data.DataTable result = new System.Data.DataTable();
            int 长度1 = 0;
            int 长度2 = 0;
            string[] 长度 = values.Split('/');
            长度1 = int.Parse(长度[0].Length == 0 ? nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(82384) : 长度[0]);
            if (长度.Length > 1)
            {
                长度2 = int.Parse(长度[1].Length == 0 ? nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(82390) : 长度[1]);
            }

            // For non-negative lengths, the sum is at most the larger one only when one length is
            // 0, so this selects the single-bar path. "6000" or "6000/0" gives 计算 with 6000, while
            // "6000/4000" (10000 > 6000) goes to 计算双根. When both are 0, the empty table with no
            // columns is returned.
            if (长度1 + 长度2 <= (长度2 > 长度1 ? 长度2 : 长度1))
            {
                if (长度1 + 长度2 > 0)
                {
                    result = 计算(DataSource, 长度1 + 长度2);
                }
            }
            else
            {
                result = 计算双根(DataSource, 长度1, 长度2, Type);
            }

            return result;
        }

        /// <summary>
        /// Returns a new list ordered by Name, longest first, and leaves the input list's order as
        /// it was. Both lists hold the same model objects, so later changes to Num are seen through
        /// either list.
        /// </summary>
        protected System.Collections.Generic.List<model> _排序(System.Collections.Generic.List<model> list)
        {
            System.Collections.Generic.List<model> list2 = list;

            System.Linq.IOrderedEnumerable<model> source = System.Linq.Enumerable.OrderByDescending(list2, x => x.Name);

            list = System.Linq.Enumerable.ToList(source);

            return list;
        }

        /// <summary>
        /// Plans cuts for two bar lengths, given in either order. 相同 is compared with a fixed
        /// string to pick the shorter bar when both bars score the same. Each stage uses up Num on
        /// the shared models, so moving a stage changes which pieces later stages can still use.
        /// </summary>
        protected System.Data.DataTable 计算双根(System.Data.DataTable 数据表, int 长度1, int 长度2, string 相同)
        {
            DataTable 结果 = new DataTable();
            // Working layout: column 0 holds the leftover text, 1 the bar length, 2 the bar count,
            // then (length, count) pairs from column 3 on. 两端相加刚好, 添加对比 and 添加对比1 add more pair
            // columns when they need them.
            结果.Columns.Add(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(82396), typeof(string));
            结果.Columns.Add(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(82404), typeof(string));
            结果.Columns.Add(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(82416), typeof(string));
            结果.Columns.Add(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(82424), typeof(string));
            结果.Columns.Add(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(82434), typeof(string));

            // These are the max and min of the two lengths: with 3000 and 6000 they are 6000 and
            // 3000, whatever the input order.
            int 比较长 = 长度1 > 长度2 ? 长度1 : 长度2;
            int 比较短 = 长度1 < 长度2 ? 长度1 : 长度2;

            List<model> list = new List<model>();
            // Each source row must hold integer text in both named columns, or int.Parse throws.
            foreach (DataRow item in 数据表.Rows)
            {
                model m = new model();
                m.Name = int.Parse(item[nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(82444)].ToString());
                m.Num = int.Parse(item[nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(82460)].ToString());
                list.Add(m);
            }

            list = _排序(list);

            // Pieces exactly as long as the longer bar take one whole bar each with no cut, so the
            // bar count and the piece count are both Num.
            List<model> 长根 = list.Where(x => x.Name == 比较长 && x.Num > 0).OrderByDescending(x => x.Name).ToList();
            foreach (model m in 长根)
            {
                DataRow row = 结果.NewRow();
                row[0] = "";
                row[1] = 比较长;
                row[2] = m.Num;
                row[3] = m.Name;
                row[4] = m.Num;
                结果.Rows.Add(row);
                // Zeroing Num removes these pieces from every later Where filter on Num > 0.
                m.Num = 0;
            }

            // Pieces longer than the shorter bar can only come from the longer bar. They are
            // planned in whole bars here, before the shorter bar's exact matches and the pair
            // search use up stock.
            List<model> 较长 = list.Where(x => x.Num > 0 && x.Name > 比较短).OrderByDescending(x => x.Name).ToList();
            foreach (model m in 较长)
            {
                添加对比(m, list, 比较长, 结果);
            }

            // Same as the longer-bar case, for pieces exactly as long as the shorter bar.
            List<model> 短根 = list.Where(x => x.Name == 比较短 && x.Num > 0).OrderByDescending(x => x.Name).ToList();
            foreach (model m in 短根)
            {
                DataRow row = 结果.NewRow();
                row[0] = "";
                row[1] = 比较短;
                row[2] = m.Num;
                row[3] = m.Name;
                row[4] = m.Num;
                结果.Rows.Add(row);
                m.Num = 0;
            }

            // Exact pairs are searched on the longer bar first, so pieces used there are no longer
            // offered to the shorter bar.
            结果 = 两端相加刚好(list, 比较长, 结果);
            结果 = 两端相加刚好(list, 比较短, 结果);

            // The list is filtered once, so a piece whose Num reaches 0 inside the loop (through
            // 查找余料 or 添加对比) is still iterated; the guard below skips it.
            List<model> 剩余 = list.Where(x => x.Num > 0).OrderByDescending(x => x.Name).ToList();
            foreach (model m in 剩余)
            {
                if (m.Num <= 0)
                {
                    continue;
                }

                // Trial runs: 余料对比 takes filler pieces out of 剩余 through 查找余料, so its combination
                // text (item 0) goes to 数据恢复 to put those counts back. Restoring right after each
                // trial makes the long and short trials start from the same counts.
                List<string> 长对比 = 余料对比(m, 剩余, 比较长);
                if (长对比.Count == 2)
                {
                    数据恢复(长对比[0], 剩余);
                }

                List<string> 短对比 = 余料对比(m, 剩余, 比较短);
                if (短对比.Count == 2)
                {
                    数据恢复(短对比[0], 剩余);
                }

                // Item 1 of each trial is a score from DataTable.Compute, and the bar with the
                // lower score is used. For example, short 0.2 and long 0.1 choose the longer bar.
                // On a tie, 相同 matching the fixed string picks the shorter bar, otherwise the
                // longer. When only one trial returns two items, that bar is used; when neither
                // does, the piece gets no row here.
                if (短对比.Count == 2 && 长对比.Count == 2)
                {
                    if (float.Parse(短对比[1]) > float.Parse(长对比[1]))
                    {
                        添加对比(m, 剩余, 比较长, 结果);
                    }
                    else if (float.Parse(短对比[1]) < float.Parse(长对比[1]))
                    {
                        添加对比(m, 剩余, 比较短, 结果);
                    }
                    else if (相同 == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(82474))
                    {
                        添加对比(m, 剩余, 比较短, 结果);
                    }
                    else
                    {
                        添加对比(m, 剩余, 比较长, 结果);
                    }
                }
                else if (短对比.Count == 2)
                {
                    添加对比(m, 剩余, 比较短, 结果);
                }
                else if (长对比.Count == 2)
                {
                    添加对比(m, 剩余, 比较长, 结果);
                }
            }

            // Second pass over what is still in stock. Here the piece count is taken as Num modulo
            // the pieces per bar, so 余料对比1 and 添加对比1 plan one bar holding that many pieces and
            // fill the rest of it.
            List<model> 零头 = list.Where(x => x.Num > 0).OrderByDescending(x => x.Name).ToList();
            foreach (model m in 零头)
            {
                if (m.Num <= 0)
                {
                    continue;
                }

                List<string> 长对比 = 余料对比1(m, 零头, 比较长);
                if (长对比.Count == 2)
                {
                    数据恢复(长对比[0], 零头);
                }

                List<string> 短对比 = 余料对比1(m, 零头, 比较短);
                if (短对比.Count == 2)
                {
                    数据恢复(短对比[0], 零头);
                }

                if (短对比.Count == 2 && 长对比.Count == 2)
                {
                    if (float.Parse(短对比[1]) > float.Parse(长对比[1]))
                    {
                        添加对比1(m, 零头, 比较长, 结果);
                    }
                    else if (float.Parse(短对比[1]) < float.Parse(长对比[1]))
                    {
                        添加对比1(m, 零头, 比较短, 结果);
                    }
                    else if (相同 == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(82480))
                    {
                        添加对比1(m, 零头, 比较短, 结果);
                    }
                    else
                    {
                        添加对比1(m, 零头, 比较长, 结果);
                    }
                }
                else if (短对比.Count == 2)
                {
                    添加对比1(m, 零头, 比较短, 结果);
                }
                else if (长对比.Count == 2)
                {
                    添加对比1(m, 零头, 比较长, 结果);
                }
            }

            // Output layout: the first three working columns are copied, and the (length, count)
            // pairs from column 3 on are joined into the fourth column until the first empty
            // length cell.
            DataTable dataTable = new DataTable();
            dataTable.Columns.Add(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(82486), typeof(string));
            dataTable.Columns.Add(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(82494), typeof(string));
            dataTable.Columns.Add(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(82506), typeof(string));
            dataTable.Columns.Add(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(82514), typeof(string));

            foreach (DataRow item in 结果.Rows)
            {
                DataRow row = dataTable.NewRow();
                row[0] = item[0];
                row[1] = item[1];
                row[2] = item[2];
                for (int i = 3; i < 结果.Columns.Count; i += 2)
                {
                    if (string.IsNullOrEmpty(item[i].ToString()))
                    {
                        break;
                    }

                    // row[3] starts as DBNull, whose ToString is empty, so the first pair is
                    // joined onto nothing. Leading spaces and '+' characters are trimmed after the
                    // loop.
                    row[3] = row[3] + nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(82522) + item[i].ToString() + nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(82528) + item[i + 1].ToString();
                }

                row[3] = row[3].ToString().TrimStart(' ').TrimStart('+').TrimStart(' ');
                dataTable.Rows.Add(row);
            }

            // Select with an empty filter keeps every row and sorts the rows by the expression
            // from Y1F3i8yoos. CopyToDataTable throws when there are no rows, so an input that
            // yields no plan rows ends here with an exception.
            return System.Data.DataTableExtensions.CopyToDataTable(dataTable.Select("", nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(82534)));
        }

        /// <summary>
        /// Plans one bar of length value holding num3 = Num % num pieces of m, then fills the rest
        /// of that bar. Example: value 6000, Name 2500, Num 5 gives num 2, num2 1000 and num3 1, so
        /// the row shows bar count 1 and 2500 ×1, and 查找余料 is asked to fill (2−1)×2500+1000 = 3500.
        /// No row is added when num3 is 0.
        /// </summary>
        protected void 添加对比1(model m, System.Collections.Generic.List<model> listout, int value, System.Data.DataTable 结果)
        {
            int num = value / m.Name;
            int num2 = value % m.Name;
            int num3 = m.Num % num;
            if (num3 > 0)
            {
                DataRow row = 结果.NewRow();
                row[1] = value;
                row[2] = 1;
                row[3] = m.Name;
                row[4] = num3;
                m.Num -= num3;
                int e = (num - num3) * m.Name + num2;
                string[] array = 查找余料(listout, e);
                // The leftover length from 查找余料 goes into column 0, with a suffix, only when it
                // differs from the fixed string compared here.
                if (array[1].ToString().Trim() != nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(82554))
                {
                    row[0] = array[1] + nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(82560);
                }

                // Each (length, count) pair of the filler goes into the first free pair of
                // columns. When 查找空列 returns 0, no pair is free, so two columns are added.
                List<string[]> list = this.拆分组合(array[0]);
                for (int i = 0; i < list.Count; i++)
                {
                    int num4 = this.查找空列(row, 结果.Columns.Count);
                    if (num4 == 0)
                    {
                        string text = (结果.Columns.Count / 2).ToString();
                        结果.Columns.Add(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(82568) + text, typeof(string));
                        结果.Columns.Add(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(82576) + text, typeof(string));
                        row[4 + i * 2 + 1] = list[i][0];
                        row[4 + i * 2 + 2] = list[i][1];
                    }
                    else
                    {
                        row[num4] = list[i][0];
                        row[num4 + 1] = list[i][1];
                    }
                }

                结果.Rows.Add(row);
            }
        }

        /// <summary>
        /// Trial version of 添加对比1 that writes no row. It returns an empty list when num3 is 0,
        /// including when m is longer than value, and otherwise returns [filler combination text,
        /// score]. It still lowers Num on filler pieces through 查找余料, which the caller undoes with
        /// 数据恢复.
        /// </summary>
        protected System.Collections.Generic.List<string> 余料对比1(model m, System.Collections.Generic.List<model> listout, int value)
        {
            int num = value / m.Name;
            int num2 = value % m.Name;
            int num3 = num > 0 ? m.Num % num : 0;
            List<string> list = new List<string>();
            if (num3 > 0)
            {
                int e = (num - num3) * m.Name + num2;
                string text = "";
                List<string[]> list2 = new List<string[]>();
                string text2 = null;
                string[] array = 查找余料(listout, e);
                // Only one bar is planned, so the leftover length is paired with a single fixed
                // count string.
                string[] item = new string[2]
                {
                    array[1].ToString(),
                    nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(82584)
                };
                list2.Add(item);
                text2 += array[0].ToString();
                list.Add(text2);
                list2 = 重复合并(list2);
                foreach (string[] array2 in list2)
                {
                    if (array2[0].ToString() != nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(82590))
                    {
                        text = text + array2[0].ToString() + nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(82596) + array2[1] + nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(82602);
                    }
                }

                text = text.TrimEnd('+').TrimStart(' ');
                // The score comes from DataTable.Compute over an expression built from the
                // leftover terms, or a fallback string when there are none, plus value and a fixed
                // filter string. 计算双根 compares this text with float.Parse.
                string item2 = new DataTable().Compute(((text == "") ? nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(82608) : text) + nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(82614) + value + nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(82622), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(82632)).ToString();
                list.Add(item2);
            }

            return list;
        }

        /// <summary>
        /// Undoes a trial run. It parses a combination text with 拆分组合 and adds each count back to
        /// the first model in listout whose Name, as text, equals the length. Null or empty text
        /// does nothing, and a length with no matching model is ignored.
        /// </summary>
        protected void 数据恢复(string 结果, System.Collections.Generic.List<model> listout)
        {
            List<string[]> list = new List<string[]>();
            if (!string.IsNullOrEmpty(结果))
            {
                list = 拆分组合(结果);
            }

            foreach (string[] item in list)
            {
                foreach (model item2 in listout)
                {
                    if (item2.Name.ToString() == item[0])
                    {
                        item2.Num += int.Parse(item[1]);
                        break;
                    }
                }
            }
        }

        /// <summary>
        /// Plans num3 = Num / num whole bars of length value, each holding num = value / Name
        /// pieces of m, and fills each bar's offcut num2. Example: value 6000, Name 2500, Num 5
        /// gives num 2, num2 1000 and num3 2, so bar count 2 and 4 pieces, and Num drops to 1 for a
        /// later part-filled bar. Returns the same 结果 it was given.
        /// </summary>
        protected System.Data.DataTable 添加对比(model m, System.Collections.Generic.List<model> listout, int value, System.Data.DataTable 结果)
        {
            int num = value / m.Name;
            int num2 = value % m.Name;
            int num3 = m.Num / num;
            if (num3 > 0)
            {
                DataRow row = 结果.NewRow();
                row[1] = value;
                row[2] = num3;
                row[3] = m.Name;
                row[4] = num3 * num;
                m.Num -= num3 * num;
                List<string[]> list = new List<string[]>();
                List<string[]> list2 = new List<string[]>();
                string text = null;
                // There is one filler search per bar because each search uses up pieces, so later
                // bars may get a different filler than the first, or none.
                for (int i = 0; i < num3; i++)
                {
                    string[] array = 查找余料(listout, num2);
                    string[] item = new string[2]
                    {
                        array[1].ToString(),
                        nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(82646)
                    };
                    list.Add(item);
                    text += array[0].ToString();
                }

                // text joins the fillers of all bars, so 拆分组合, through its 重复合并 step, gives the
                // total count per length across those bars.
                if (!string.IsNullOrEmpty(text))
                {
                    list2 = 拆分组合(text);
                }

                // Merging counts bars by leftover length, so column 0 lists each leftover length
                // with the number of bars that have it.
                list = 重复合并(list);
                foreach (string[] array2 in list)
                {
                    if (array2[0].ToString() != nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(82652))
                    {
                        row[0] = row[0] + array2[0].ToString() + nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(82658) + array2[1] + nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(82664);
                    }
                }

                row[0] = row[0].ToString().TrimEnd('+')
                    .TrimStart(' ');
                for (int j = 0; j < list2.Count; j++)
                {
                    int num4 = 查找空列(row, 结果.Columns.Count);
                    if (num4 == 0)
                    {
                        string text2 = (结果.Columns.Count / 2).ToString();
                        结果.Columns.Add(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(82670) + text2, typeof(string));
                        结果.Columns.Add(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(82678) + text2, typeof(string));
                        row[4 + j * 2 + 1] = list2[j][0];
                        row[4 + j * 2 + 2] = list2[j][1];
                    }
                    else
                    {
                        row[num4] = list2[j][0];
                        row[num4 + 1] = list2[j][1];
                    }
                }

                结果.Rows.Add(row);
            }

            return 结果;
        }

        /// <summary>
        /// Trial version of 添加对比: it runs the same per-bar filler searches without adding a row and
        /// returns [joined filler text, score]. It returns an empty list when Num is below the
        /// pieces one bar holds or m is longer than value. Unlike 余料对比1, the score expression also
        /// includes num3.
        /// </summary>
        protected System.Collections.Generic.List<string> 余料对比(model m, System.Collections.Generic.List<model> listout, int value)
        {
            int num = value / m.Name;
            int num2 = value % m.Name;
            int num3 = num > 0 ? m.Num / num : 0;
            List<string> list = new List<string>();
            if (num3 > 0)
            {
                string text = "";
                List<string[]> list2 = new List<string[]>();
                string text2 = null;
                for (int i = 0; i < num3; i++)
                {
                    string[] array = 查找余料(listout, num2);
                    string[] item = new string[2]
                    {
                        array[1].ToString(),
                        nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(82686)
                    };
                    list2.Add(item);
                    text2 += array[0].ToString();
                }

                list.Add(text2);
                list2 = 重复合并(list2);
                foreach (string[] array2 in list2)
                {
                    if (array2[0].ToString() != nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(82692))
                    {
                        text = text + array2[0].ToString() + nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(82698) + array2[1] + nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(82704);
                    }
                }

                text = text.TrimEnd('+').TrimStart(' ');
                DataTable dataTable = new DataTable();
                string item2 = dataTable.Compute(((!(text == "")) ? text : nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(82710)) + nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(82716) + value + nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(82724) + num3 + nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(82730), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(82736)).ToString();
                list.Add(item2);
            }

            return list;
        }

        /// <summary>
        /// Two-pointer search for pairs of piece lengths below value that add up to exactly value.
        /// The list is sorted longest first, so num starts at the longest and num3 at the shortest.
        /// A sum below value moves num3 to a longer piece, and a sum above moves num to a shorter
        /// one. Example: value 6000 with 4000, 3500, 2500 and 2000 matches 4000+2000, then
        /// 3500+2500.
        /// </summary>
        protected System.Data.DataTable 两端相加刚好(System.Collections.Generic.List<model> listout, int value, System.Data.DataTable 结果)
        {
            List<model> list = listout.Where(x => x.Name < value && x.Num > 0).OrderByDescending(x => x.Name).ToList();
            int num = 0;
            int num3 = list.Count - 1;
            // The pair needs columns 5 and 6. They are added only while the table has fewer than
            // six columns, so the second call, or pair columns already added, do not add them
            // again.
            if (结果.Columns.Count < 6)
            {
                结果.Columns.Add(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(82750), typeof(string));
                结果.Columns.Add(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(82760), typeof(string));
            }

            while (num < num3)
            {
                // The row is filled before the checks but added only on an exact match.
                DataRow row = 结果.NewRow();
                row[0] = "";
                row[1] = value;
                row[2] = list[num3].Num;
                row[3] = list[num].Name;
                row[4] = list[num].Num;
                row[5] = list[num3].Name;
                row[6] = list[num3].Num;
                if (list[num].Name + list[num3].Name < value)
                {
                    num3--;
                    continue;
                }

                if (list[num].Name + list[num3].Name != value)
                {
                    num++;
                    continue;
                }

                // A matched pair cuts as many bars as the smaller of the two counts. With 3 of one
                // length and 5 of the other, 3 bars are cut, the first type is zeroed and the
                // second keeps 2. Both pointers then move on, and any stock still left is kept for
                // later stages.
                if (list[num3].Num - list[num].Num == 0)
                {
                    list[num].Num = 0;
                    list[num3].Num = 0;
                }
                else if (list[num3].Num - list[num].Num > 0)
                {
                    row[2] = list[num].Num;
                    row[4] = list[num].Num;
                    row[6] = list[num].Num;
                    list[num3].Num -= list[num].Num;
                    list[num].Num = 0;
                }
                else
                {
                    row[2] = list[num3].Num;
                    row[4] = list[num3].Num;
                    row[6] = list[num3].Num;
                    list[num].Num -= list[num3].Num;
                    list[num3].Num = 0;
                }

                结果.Rows.Add(row);
                num++;
                num3--;
            }

            return 结果;
        }

        /// <summary>
        /// Plans cuts from one bar length and returns the four-column result without sorting it. It
        /// runs pieces of exactly value length, then exact pairs, then whole bars per remaining
        /// piece type, then one part-filled bar for that type's remainder.
        /// </summary>
        public System.Data.DataTable 计算(System.Data.DataTable 数据表, int value)
        {
            DataTable 结果 = new DataTable();
            // Working layout: column 0 holds the leftover text, 1 the bar count, then (length,
            // count) pairs from column 2. The bar length is not stored per row; it is added when
            // the output is built.
            结果.Columns.Add(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(82770), typeof(string));
            结果.Columns.Add(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(82778), typeof(string));
            结果.Columns.Add(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(82786), typeof(string));
            结果.Columns.Add(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(82796), typeof(string));

            List<model> list = new List<model>();
            foreach (DataRow item in 数据表.Rows)
            {
                model m = new model();
                m.Name = int.Parse(item[nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(82806)].ToString());
                m.Num = int.Parse(item[nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(82822)].ToString());
                list.Add(m);
            }

            list = _排序(list);

            List<model> 整根 = list.Where(x => x.Name == value && x.Num > 0).OrderByDescending(x => x.Name).ToList();
            foreach (model m in 整根)
            {
                DataRow row = 结果.NewRow();
                row[0] = "";
                row[1] = m.Num;
                row[2] = m.Name;
                row[3] = m.Num;
                结果.Rows.Add(row);
                m.Num = 0;
            }

            // Same exact-pair search as 两端相加刚好, on this layout (bar count in column 1, pairs in
            // columns 2–5). The '<= 0' branch is only reached for a negative difference, because 0
            // is handled first.
            List<model> 短根 = list.Where(x => x.Name < value && x.Num > 0).OrderByDescending(x => x.Name).ToList();
            int 头 = 0;
            int 尾 = 短根.Count - 1;
            // These pair columns are added even when no pair is found, so in later rows 查找空列
            // returns 4 for the first filler pair.
            结果.Columns.Add(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(82836), typeof(string));
            结果.Columns.Add(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(82846), typeof(string));
            while (头 < 尾)
            {
                DataRow row = 结果.NewRow();
                row[0] = "";
                row[1] = 短根[尾].Num;
                row[2] = 短根[头].Name;
                row[3] = 短根[头].Num;
                row[4] = 短根[尾].Name;
                row[5] = 短根[尾].Num;
                if (短根[头].Name + 短根[尾].Name < value)
                {
                    尾--;
                    continue;
                }

                if (短根[头].Name + 短根[尾].Name != value)
                {
                    头++;
                    continue;
                }

                if (短根[尾].Num - 短根[头].Num == 0)
                {
                    短根[头].Num = 0;
                    短根[尾].Num = 0;
                }
                else if (短根[尾].Num - 短根[头].Num <= 0)
                {
                    row[1] = 短根[尾].Num;
                    row[3] = 短根[尾].Num;
                    row[5] = 短根[尾].Num;
                    短根[头].Num -= 短根[尾].Num;
                    短根[尾].Num = 0;
                }
                else
                {
                    row[1] = 短根[头].Num;
                    row[3] = 短根[头].Num;
                    row[5] = 短根[头].Num;
                    短根[尾].Num -= 短根[头].Num;
                    短根[头].Num = 0;
                }

                结果.Rows.Add(row);
                头++;
                尾--;
            }

            // The list stays sorted longest first, so longer pieces get their bars before shorter
            // ones are spent as filler.
            List<model> 剩余 = list.Where(x => x.Num > 0).OrderByDescending(x => x.Name).ToList();
            foreach (model m in 剩余)
            {
                if (m.Num <= 0)
                {
                    continue;
                }

                // Example: value 6000, Name 2500, Num 5 gives 根数 2 pieces per bar, 余长 1000 offcut
                // per bar, 整数 2 whole bars and 余数 1 piece for a part-filled bar.
                int 根数 = value / m.Name;
                int 余长 = value % m.Name;
                int 整数 = m.Num / 根数;
                int 余数 = m.Num % 根数;
                if (整数 > 0)
                {
                    DataRow row = 结果.NewRow();
                    row[1] = 整数;
                    row[2] = m.Name;
                    row[3] = 整数 * 根数;
                    m.Num -= 整数 * 根数;
                    List<string[]> 余料列表 = new List<string[]>();
                    List<string[]> 组合 = new List<string[]>();
                    string text = null;
                    // Filler is searched in list, so any shorter piece with stock left can fill
                    // the offcut, including types this loop has not reached yet. Those types then
                    // have fewer pieces when their turn comes, and the guard at the top of the
                    // loop skips any that reach 0.
                    for (int i = 0; i < 整数; i++)
                    {
                        string[] 余料 = 查找余料(list, 余长);
                        余料列表.Add(new string[2]
                        {
                            余料[1].ToString(),
                            nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(82856)
                        });
                        text = text + 余料[0].ToString();
                    }

                    if (!string.IsNullOrEmpty(text))
                    {
                        组合 = 拆分组合(text);
                    }

                    余料列表 = 重复合并(余料列表);
                    foreach (string[] current in 余料列表)
                    {
                        if (current[0].ToString() != nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(82862))
                        {
                            row[0] = row[0] + current[0].ToString() + nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(82868) + current[1] + nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(82874);
                        }
                    }

                    row[0] = row[0].ToString().TrimEnd('+').TrimStart(' ');
                    for (int i = 0; i < 组合.Count; i++)
                    {
                        // When no free pair of columns exists, two are added and the row is
                        // written by column name. With 6 columns, both new names get suffix 3
                        // (6/2, then 7/2), and 8/2−1 = 3 finds them again.
                        int 位置 = 查找空列(row, 结果.Columns.Count);
                        if (位置 == 0)
                        {
                            结果.Columns.Add(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(82880) + 结果.Columns.Count / 2, typeof(string));
                            结果.Columns.Add(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(82888) + 结果.Columns.Count / 2, typeof(string));
                            row[nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(82896) + (结果.Columns.Count / 2 - 1)] = 组合[i][0];
                            row[nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(82904) + (结果.Columns.Count / 2 - 1)] = 组合[i][1];
                        }
                        else
                        {
                            row[位置] = 组合[i][0];
                            row[位置 + 1] = 组合[i][1];
                        }
                    }

                    结果.Rows.Add(row);
                }

                // The 余数 pieces share one bar whose free length is (根数 − 余数) × Name + 余长. In the
                // example above, (2−1)×2500+1000 = 3500 is passed to 查找余料.
                if (余数 > 0)
                {
                    DataRow row = 结果.NewRow();
                    row[1] = 1;
                    row[2] = m.Name;
                    row[3] = 余数;
                    m.Num -= 余数;
                    int 长度 = (根数 - 余数) * m.Name + 余长;
                    string[] 余料 = 查找余料(list, 长度);
                    // Column 0 gets the leftover length, with a suffix, only when it differs from
                    // the fixed string compared here.
                    if (余料[1].ToString().Trim() != nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(82912))
                    {
                        row[0] = 余料[1] + nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(82918);
                    }

                    List<string[]> 组合 = 拆分组合(余料[0]);
                    for (int i = 0; i < 组合.Count; i++)
                    {
                        int 位置 = 查找空列(row, 结果.Columns.Count);
                        if (位置 == 0)
                        {
                            结果.Columns.Add(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(82926) + 结果.Columns.Count / 2, typeof(string));
                            结果.Columns.Add(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(82934) + 结果.Columns.Count / 2, typeof(string));
                            row[nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(82942) + (结果.Columns.Count / 2 - 1)] = 组合[i][0];
                            row[nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(82950) + (结果.Columns.Count / 2 - 1)] = 组合[i][1];
                        }
                        else
                        {
                            row[位置] = 组合[i][0];
                            row[位置 + 1] = 组合[i][1];
                        }
                    }

                    结果.Rows.Add(row);
                }
            }

            // Output layout: column 0 holds the leftover text, 1 the bar length, 2 the bar count,
            // and 3 all (length, count) pairs joined, stopping at the first empty length.
            DataTable dataTable = new DataTable();
            dataTable.Columns.Add(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(82958), typeof(string));
            dataTable.Columns.Add(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(82966), typeof(string));
            dataTable.Columns.Add(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(82978), typeof(string));
            dataTable.Columns.Add(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(82986), typeof(string));
            foreach (DataRow item in 结果.Rows)
            {
                DataRow dataRow = dataTable.NewRow();
                dataRow[0] = item[0];
                dataRow[1] = value;
                dataRow[2] = item[1];
                for (int i = 2; i < 结果.Columns.Count; i += 2)
                {
                    if (string.IsNullOrEmpty(item[i].ToString()))
                    {
                        break;
                    }

                    dataRow[3] = dataRow[3] + nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(82994) + item[i].ToString() + nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(83000) + item[i + 1].ToString();
                }

                dataRow[3] = dataRow[3].ToString().TrimStart(' ').TrimStart('+').TrimStart(' ');
                dataTable.Rows.Add(dataRow);
            }

            return dataTable;
        }

        /// <summary>
        /// Adds the counts of later entries with an equal key into the first such entry and returns
        /// the entries that are kept, in their order. It edits the arrays in place: each later
        /// duplicate's key is overwritten with a marker string, and entries whose key equals the
        /// string from Y1F3i8yoos(83006) are skipped. Example: with [100,1], [200,1] and [100,2],
        /// the first entry becomes [100,3]. Counts must be integer text, or int.Parse throws.
        /// </summary>
        public System.Collections.Generic.List<string[]> 重复合并(System.Collections.Generic.List<string[]> 返回)
        {
            List<string[]> list = new List<string[]>();
            for (int i = 0; i < 返回.Count; i++)
            {
                if (!(返回[i][0] != nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(83006)))
                {
                    continue;
                }

                for (int index = i + 1; index < 返回.Count; index++)
                {
                    if (!(返回[i][0] == 返回[index][0]))
                    {
                        continue;
                    }

                    返回[i][1] = (int.Parse(返回[i][1].ToString()) + int.Parse(返回[index][1].ToString())).ToString();
                    返回[index][0] = nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(83012);
                }

                list.Add(返回[i]);
            }

            return list;
        }

        /// <summary>
        /// Greedy filler for a free length. It picks the longest piece type with stock that is not
        /// longer than 余料长度, takes some of those pieces, lowers their Num and recurses on the
        /// length left over. It returns [combination text of (length, count) pairs, final leftover
        /// length as text], or ["", 余料长度] when no piece fits.
        /// </summary>
        private string[] 查找余料(System.Collections.Generic.List<model> listout, int 余料长度)
        {
            List<model> list = listout.Where(x => x.Name <= 余料长度 && x.Num > 0).OrderByDescending(x => x.Name).ToList();
            string[] array = new string[2]
            {
                "",
                余料长度.ToString()
            };
            if (list.Count <= 0)
            {
                return array;
            }

            int width = 余料长度 / list[0].Name;
            int rest = 余料长度 % list[0].Name;
            // When Num is not a multiple of what fits, only Num % width pieces are taken;
            // otherwise a full width is taken. Example: length 1000 with 300 ×7 gives width 3 and
            // 7 % 3 = 1, so one 300 is taken and 700 recurses. Then 6 % 2 = 0, so two are taken,
            // leaving 100, where no piece fits, so the leftover is 100.
            int num3 = list[0].Num % width;
            if (num3 > 0)
            {
                array[0] = array[0] + list[0].Name + nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(83018);
                array[0] = array[0] + num3 + nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(83024);
                list[0].Num -= num3;
                // The recursion uses the same listout, so later steps see the Num already lowered
                // here.
                int num4 = 余料长度 - num3 * list[0].Name;
                string[] array4 = 查找余料(listout, num4);
                array[0] += array4[0];
                array[1] = array4[1];
            }
            else
            {
                array[0] += list[0].Name + nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(83030);
                array[0] += width + nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(83036);
                array[1] = rest.ToString();
                list[0].Num -= width;
                if (rest > 0)
                {
                    string[] array4 = 查找余料(listout, rest);
                    array[0] += array4[0];
                    array[1] = array4[1];
                }
            }

            return array;
        }

        /// <summary>
        /// Returns the first column index from 3 on whose value prints as empty and that has a
        /// following column, or 0 when there is none. 0 can mean "not found" because the search
        /// never starts below 3. New rows hold DBNull, which prints as empty, so unset cells count
        /// as free.
        /// </summary>
        private int 查找空列(System.Data.DataRow 行, int 列数)
        {
            for (int i = 3; i < 列数 - 1; i++)
            {
                if (行[i].ToString() == "")
                {
                    return i;
                }
            }

            return 0;
        }

        /// <summary>
        /// Parses combination text: it splits on '@', splits each part on '|' into [length, count],
        /// and merges equal lengths with 重复合并. Text after the last '@' is ignored, so "300|2@"
        /// yields one pair and "" yields none.
        /// </summary>
        private System.Collections.Generic.List<string[]> 拆分组合(string 组合)
        {
            List<string[]> list = new List<string[]>();
            string[] result = 组合.Split('@');
            for (int i = 0; i < result.Length - 1; i++)
            {
                string[] array = result[i].Split('|');
                list.Add(new string[2]
                {
                    array[0],
                    array[1]
                });
            }

            return 重复合并(list);
        }
    }
}
