/*
 * Loads saved table settings from an XML file into the static fields of the partial TableSetup
 * class. XmlDeserialize opens the file and takes the first node matched by a selector string from
 * Y1F3i8yoos. It walks that node's child elements in document order, matches each element name
 * against more Y1F3i8yoos strings, and copies the element's text into one field, either unchanged
 * or through ToNumber. One element is also parsed as JSON and passed to gangjinzhongliang, and
 * another is split by a regular expression into GjfhzhS. Any exception is logged through WriteLog,
 * and then SetGjzlDefault runs if Has_gjzl is still null.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Xml;
using System.Runtime.CompilerServices;
using System.Web.Script.Serialization;
using System.Text.RegularExpressions;
using nqpOtXOo470rCyblmb;

namespace DataTables
{
    public partial class TableSetup
    {
        /// <summary>
        /// NoInlining stops the JIT from inlining this method into its callers, so it keeps its own
        /// call frame.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static void XmlDeserialize(string path)
        {
            // This gate is checked before any file access. When Ha53oSVSqV(956) returns false, the
            // method returns at once, so no field is touched and the Has_gjzl default at the end
            // is skipped as well.
            if (!nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Ha53oSVSqV(956))
            {
                // This is the only path that leaves without reaching the SetGjzlDefault check
                // below.
                return;
            }
            // One serializer is created per call, and only the JSON element below uses it.
            JavaScriptSerializer serializer = new JavaScriptSerializer();
            // Raising MaxJsonLength to int.MaxValue lifts the serializer's default limit of
            // 2,097,152 characters, so a long JSON text in that element is not rejected because of
            // its length.
            serializer.MaxJsonLength = int.MaxValue;
            // Loading and every field assignment sit inside one try block. The first exception
            // stops the walk: fields already assigned keep their new values, and later elements
            // are not read.
            try
            {
                // A missing file is not an error. The block is skipped, all fields keep their
                // current values, and control goes straight to the Has_gjzl check after the catch.
                if (File.Exists(path))
                {
                    // The document is built fresh on each call, so nothing parsed by an earlier
                    // call carries over except the static fields it set.
                    System.Xml.XmlDocument xmlDoc = new XmlDocument();
                    // Load reads and parses the whole file at once. A file that is not well-formed
                    // XML throws XmlException here, and the catch below logs it.
                    xmlDoc.Load(path);
                    // Only the first node that SelectNodes returns is used. If nothing matches,
                    // the XmlNodeList indexer returns null and the foreach below throws
                    // NullReferenceException. If the first match is not an element, the cast
                    // throws. Either way the message ends up in WriteLog.
                    XmlElement root = (XmlElement)xmlDoc.SelectNodes(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(70332))[0];//选择跟节点
                    // Enumerating an XmlElement yields only its direct child nodes, in document
                    // order. A name that appears twice is assigned twice and the later value wins.
                    // A field whose element is absent keeps whatever value it had before the call.
                    foreach (XmlNode node in root)
                    {
                        // A child whose text equals this Y1F3i8yoos string is skipped before any
                        // name is checked, including the element handled just below.
                        if (node.InnerText == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(70356))
                        {
                            // Skipping here leaves that element's field unchanged instead of
                            // overwriting it.
                            continue;
                        }
                        // This one element is accepted even with empty text, because Dyhfgx is
                        // assigned before the empty-text filter, so a file can clear that field.
                        // After the assignment, control still falls into the name chain below.
                        if (node.Name == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(70368))
                        {
                            Dyhfgx = node.InnerText;
                        }
                        else if ((node.InnerText ?? "") == "")
                        {
                            // Every other element with empty text stops here, so an empty element
                            // never clears its field or reaches ToNumber.
                            continue;
                        }

                        // Besides storing the raw text in Llzl, this element's text is JSON: an
                        // array of string arrays, for example [["a","b"],["c"]], which becomes a
                        // List<string[]> holding two rows.
                        if (node.Name == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(70384))
                        {
                            Llzl = node.InnerText;
                            List<string[]> panNumArry = null;
                            // Only text longer than 100 characters is parsed. Text of 100
                            // characters or fewer leaves panNumArry null.
                            if (Llzl.Length > 100)
                            {
                                // If the text cannot be converted to List<string[]>, the
                                // serializer throws, and the outer catch stops the walk with every
                                // later element unread.
                                panNumArry = serializer.Deserialize<List<string[]>>(Llzl);
                            }
                            // gangjinzhongliang is called on every pass through this branch,
                            // whether the list was parsed or left null.
                            gangjinzhongliang(panNumArry);
                        }
                        else if (node.Name == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(70396))
                        {
                            // The branches below are of two kinds. Text fields such as Lb_fmbz
                            // take InnerText unchanged, while numeric fields pass it through
                            // ToNumber first.
                            Lb_fmbz = node.InnerText;
                        }
                        else if (node.Name == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(70414))
                        {
                            // Lb_hg is the first value converted with ToNumber. Any exception
                            // ToNumber raises for unusable text is caught by the outer handler and
                            // ends the walk at this element.
                            Lb_hg = ToNumber(node.InnerText);
                        }
                        else if (node.Name == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(70428))
                        {
                            // Fmdwmc and FmdwmcStr come from two separate elements, and each is
                            // stored as plain text without conversion.
                            Fmdwmc = node.InnerText;
                        }
                        else if (node.Name == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(70444))
                        {
                            FmdwmcStr = node.InnerText;
                        }
                        else if (node.Name == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(70466))
                        {
                            // Fmlogo and Fmyjtp are stored as plain text.
                            Fmlogo = node.InnerText;
                        }
                        else if (node.Name == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(70482))
                        {
                            Fmyjtp = node.InnerText;
                        }
                        else if (node.Name == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(70498))
                        {
                            // Each child is matched by name alone, so the Yctm_ elements may
                            // appear in any order in the file.
                            Yctm_logoPath = node.InnerText;
                        }
                        else if (node.Name == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(70528))
                        {
                            Yctm_xmmc = node.InnerText;
                        }
                        else if (node.Name == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(70550))
                        {
                            Yctm_btmc = node.InnerText;
                        }
                        else if (node.Name == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(70572))
                        {
                            Yctm_bhqz = node.InnerText;
                        }
                        else if (node.Name == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(70594))
                        {
                            Yctm_qzbh = node.InnerText;
                        }
                        else if (node.Name == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(70616))
                        {
                            Mrxm = node.InnerText;
                        }
                        else if (node.Name == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(70628))
                        {
                            Hsx_tpdq = node.InnerText;
                        }
                        else if (node.Name == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(70648))
                        {
                            // Hsx_ztdx is numeric, while its neighbours Hsx_tpdq and Hsx_wzdq are
                            // kept as text, so the conversion is chosen per branch and not by name
                            // prefix.
                            Hsx_ztdx = ToNumber(node.InnerText);
                        }
                        else if (node.Name == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(70668))
                        {
                            Hsx_wzdq = node.InnerText;
                        }
                        else if (node.Name == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(70688))
                        {
                            Lb_bt = node.InnerText;
                        }
                        else if (node.Name == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(70702))
                        {
                            Lb_yj = node.InnerText;
                        }
                        else if (node.Name == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(70716))
                        {
                            Lb_cddw = node.InnerText;
                        }
                        else if (node.Name == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(70734))
                        {
                            // Of the Lb_ fields, Lb_hg, these three and the four Lb_ym fields
                            // further down go through ToNumber. All other Lb_ fields are kept as
                            // strings.
                            Lb_cddwxs = ToNumber(node.InnerText);
                        }
                        else if (node.Name == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(70756))
                        {
                            Lb_jtcdqz = ToNumber(node.InnerText);
                        }
                        else if (node.Name == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(70778))
                        {
                            Lb_xlcdqz = ToNumber(node.InnerText);
                        }
                        else if (node.Name == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(70800))
                        {
                            // Kzdj, Tqd and Mgcs are stored as text. Djxs, just below, is the
                            // numeric one in this group.
                            Kzdj = node.InnerText;
                        }
                        else if (node.Name == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(70812))
                        {
                            Tqd = node.InnerText;
                        }
                        else if (node.Name == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(70822))
                        {
                            Mgcs = node.InnerText;
                        }
                        else if (node.Name == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(70834))
                        {
                            Djxs = ToNumber(node.InnerText);
                        }
                        else if (node.Name == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(70846))
                        {
                            // Gujin and Yanshenlv are stored as raw text, with no conversion.
                            Gujin = node.InnerText;
                        }
                        else if (node.Name == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(70860))
                        {
                            Yanshenlv = node.InnerText;
                        }
                        else if (node.Name == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(70882))
                        {
                            Kqyybb = ToNumber(node.InnerText);
                        }
                        else if (node.Name == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(70898))
                        {
                            Xsjtbh = ToNumber(node.InnerText);
                        }
                        else if (node.Name == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(70914))
                        {
                            Xszgs = ToNumber(node.InnerText);
                        }
                        else if (node.Name == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(70928))
                        {
                            Xsxh = ToNumber(node.InnerText);
                        }
                        else if (node.Name == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(70940))
                        {
                            Xszl = ToNumber(node.InnerText);
                        }
                        else if (node.Name == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(70952))
                        {
                            // These are a long run of numeric fields: each is converted
                            // independently, and a failure in one leaves the following ones
                            // unread.
                            Myybt = ToNumber(node.InnerText);
                        }
                        else if (node.Name == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(70966))
                        {
                            Dyfm = ToNumber(node.InnerText);
                        }
                        else if (node.Name == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(70978))
                        {
                            Dyhzfm = ToNumber(node.InnerText);
                        }
                        else if (node.Name == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(70994))
                        {
                            Dygmz = ToNumber(node.InnerText);
                        }
                        else if (node.Name == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(71008))
                        {
                            Dycd = ToNumber(node.InnerText);
                        }
                        else if (node.Name == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(71020))
                        {
                            Dyzl = ToNumber(node.InnerText);
                        }
                        else if (node.Name == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(71032))
                        {
                            Dysj = ToNumber(node.InnerText);
                        }
                        else if (node.Name == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(71044))
                        {
                            Sfhx = ToNumber(node.InnerText);
                        }
                        else if (node.Name == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(71056))
                        {
                            Spjz = ToNumber(node.InnerText);
                        }
                        else if (node.Name == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(71068))
                        {
                            // The four Lb_ym values are read one by one. A file that supplies only
                            // some of them updates only those and leaves the others as they were.
                            Lb_ymsbj = ToNumber(node.InnerText);
                        }
                        else if (node.Name == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(71088))
                        {
                            Lb_ymxbj = ToNumber(node.InnerText);
                        }
                        else if (node.Name == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(71108))
                        {
                            Lb_ymzbj = ToNumber(node.InnerText);
                        }
                        else if (node.Name == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(71128))
                        {
                            Lb_ymybj = ToNumber(node.InnerText);
                        }
                        else if (node.Name == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(71148))
                        {
                            Fzblgg = ToNumber(node.InnerText);
                        }
                        else if (node.Name == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(71164))
                        {
                            Fzblgs = ToNumber(node.InnerText);
                        }
                        else if (node.Name == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(71180))
                        {
                            Blfmbz = ToNumber(node.InnerText);
                        }
                        else if (node.Name == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(71196))
                        {
                            Hbxtfd = ToNumber(node.InnerText);
                        }
                        else if (node.Name == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(71212))
                        {
                            Xhmcybz = ToNumber(node.InnerText);
                        }
                        else if (node.Name == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(71230))
                        {
                            // Lb_bjys is stored as raw text amid numeric fields, as are Jtxs, Jgdj
                            // and Ewmnr further down.
                            Lb_bjys = node.InnerText;
                        }
                        else if (node.Name == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(71248))
                        {
                            Dysjcsj = ToNumber(node.InnerText);
                        }
                        else if (node.Name == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(71266))
                        {
                            Dgjzxzj = ToNumber(node.InnerText);
                        }
                        else if (node.Name == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(71284))
                        {
                            Dgjzdcd = ToNumber(node.InnerText);
                        }
                        else if (node.Name == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(71302))
                        {
                            Dgjzxcd = ToNumber(node.InnerText);
                        }
                        else if (node.Name == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(71320))
                        {
                            Dgjzdgs = ToNumber(node.InnerText);
                        }
                        else if (node.Name == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(71338))
                        {
                            Xgjzdgs = ToNumber(node.InnerText);
                        }
                        else if (node.Name == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(71356))
                        {
                            Jtxs = node.InnerText;
                        }
                        else if (node.Name == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(71368))
                        {
                            // Gjfhzh holds the converted number. The next element, read into
                            // GjfhzhStr, is kept as text and split further.
                            Gjfhzh = ToNumber(node.InnerText);
                        }
                        else if (node.Name == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(71384))
                        {
                            // GjfhzhStr is assigned before the pattern test, so it always reflects
                            // the file even when the split below does not happen.
                            GjfhzhStr = node.InnerText;
                            // The pattern string comes from Y1F3i8yoos and is handed to the static
                            // Regex methods on each pass.
                            string pattern = nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(71406);
                            // IsMatch and Match both run the same pattern. The three named groups
                            // are copied into GjfhzhS[0], [1] and [2] only when there is a match.
                            // Without a match, GjfhzhS keeps its previous contents.
                            if (Regex.IsMatch(GjfhzhStr, pattern))
                            {
                                Match m2 = Regex.Match(GjfhzhStr, pattern);
                                // A group name missing from the pattern, or a group that took no
                                // part in the match, gives an empty string as Value instead of
                                // throwing. GjfhzhS must have room for at least three entries.
                                GjfhzhS[0] = m2.Groups[nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(71512)].Value;
                                GjfhzhS[1] = m2.Groups[nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(71518)].Value;
                                GjfhzhS[2] = m2.Groups[nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(71524)].Value;
                            }
                        }
                        else if (node.Name == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(71530))
                        {
                            // Crjgbjl, Arqjwjj and Ykhfghz are each converted with ToNumber.
                            Crjgbjl = ToNumber(node.InnerText);
                        }
                        else if (node.Name == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(71548))
                        {
                            Arqjwjj = ToNumber(node.InnerText);
                        }
                        else if (node.Name == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(71566))
                        {
                            Ykhfghz = ToNumber(node.InnerText);
                        }
                        else if (node.Name == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(71584))
                        {
                            // The three Lb_lp fields are kept as text. Lpxsfgzf and Lpxszl after
                            // them are numeric.
                            Lb_lpyj = node.InnerText;
                        }
                        else if (node.Name == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(71602))
                        {
                            Lb_lpys = node.InnerText;
                        }
                        else if (node.Name == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(71620))
                        {
                            Lb_lpbj = node.InnerText;
                        }
                        else if (node.Name == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(71638))
                        {
                            Lpxsfgzf = ToNumber(node.InnerText);
                        }
                        else if (node.Name == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(71658))
                        {
                            Lpxszl = ToNumber(node.InnerText);
                        }
                        else if (node.Name == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(71674))
                        {
                            // Hzllbblbz and the Tj fields below are converted with ToNumber, one
                            // element each.
                            Hzllbblbz = ToNumber(node.InnerText);
                        }
                        else if (node.Name == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(71696))
                        {
                            Tjbl2xs = ToNumber(node.InnerText);
                        }
                        else if (node.Name == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(71714))
                        {
                            Tjstsl = ToNumber(node.InnerText);
                        }
                        else if (node.Name == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(71730))
                        {
                            Tjtthst = ToNumber(node.InnerText);
                        }
                        else if (node.Name == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(71748))
                        {
                            Szsdklbgb = ToNumber(node.InnerText);
                        }
                        else if (node.Name == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(71770))
                        {
                            Xlcdcycts = ToNumber(node.InnerText);
                        }
                        else if (node.Name == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(71792))
                        {
                            // Yslxs1 to Yslxs4 are four separate elements, each converted on its
                            // own. Nothing checks that all four are present.
                            Yslxs1 = ToNumber(node.InnerText);
                        }
                        else if (node.Name == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(71808))
                        {
                            Yslxs2 = ToNumber(node.InnerText);
                        }
                        else if (node.Name == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(71824))
                        {
                            Yslxs3 = ToNumber(node.InnerText);
                        }
                        else if (node.Name == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(71840))
                        {
                            Yslxs4 = ToNumber(node.InnerText);
                        }
                        else if (node.Name == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(71856))
                        {
                            Xczdzj = ToNumber(node.InnerText);
                        }
                        else if (node.Name == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(71872))
                        {
                            Jgdj = node.InnerText;
                        }
                        else if (node.Name == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(71884))
                        {
                            // Azhjj and Gjagjj are numeric, while Jgdj just above is stored as
                            // text.
                            Azhjj = ToNumber(node.InnerText);
                        }
                        else if (node.Name == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(71898))
                        {
                            Gjagjj = ToNumber(node.InnerText);
                        }
                        else if (node.Name == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(71914))
                        {
                            Ewmnr = node.InnerText;
                        }
                        else if (node.Name == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(71928))
                        {
                            // Xswlsj is the last name in the chain. A child whose name matches
                            // none of the branches falls through all of them and is ignored
                            // without error.
                            Xswlsj = ToNumber(node.InnerText);
                        }
                    }
                }
            }
            catch (Exception err)
            {
                // Only the exception message is logged, and the exception is not rethrown, so the
                // method returns normally after a failed read.
                WriteLog(err.Message);
            }
            // This check runs after every path that gets past the gate: a missing file, a failed
            // read, or a complete read.
            if (Has_gjzl == null)
            {
                // SetGjzlDefault is called only while Has_gjzl is null. A non-null value, whatever
                // set it, is left alone.
                SetGjzlDefault();
            }
        }
    }
}
