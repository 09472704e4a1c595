/*
 * Writes the static settings of TableSetup to an existing file as a root element with one child
 * element per setting, each named after its setting. The lines are built in memory first. Each
 * line is then passed through Publics.GlobalSetup.EscapeSettingLine and written to the file,
 * replacing its previous contents. A missing file is reported with a message box instead of being
 * created.
 */
using System.Collections.Generic;
using System.IO;
using System.Runtime.CompilerServices;
using System.Text;
using System.Windows.Forms;

namespace DataTables
{
    public partial class TableSetup
    {
        /// <summary>
        /// Takes the path of a file that must already exist. The settings are read from static
        /// members, so no instance is needed and the output reflects their values at the moment of
        /// the call.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static void XmlSerialize(string path)
        {
			// Because of this check, the method never creates a settings file; a caller must
			// create it first, otherwise the user only sees the message and nothing is written.
			if (!File.Exists(path))
			{
				MessageBox.Show("保存失败，文件不存在！", "提示", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
				return;
			}
			// Each entry is one full line of output, so the root tags and every setting sit on
			// separate lines, in the order they are added here.
			List<string> list = new List<string>();
			list.Add("<root>");
			// String concatenation turns each value into its ToString text, and a null value
			// becomes an empty element such as <Lb_fmbz></Lb_fmbz>. Values are inserted as they
			// are, with no XML escaping at this point.
			list.Add("<Lb_fmbz>" + Lb_fmbz + "</Lb_fmbz>");
			list.Add("<Lb_hg>" + Lb_hg + "</Lb_hg>");
			list.Add("<Yctm_logoPath>" + Yctm_logoPath + "</Yctm_logoPath>");
			list.Add("<Yctm_xmmc>" + Yctm_xmmc + "</Yctm_xmmc>");
			list.Add("<Yctm_btmc>" + Yctm_btmc + "</Yctm_btmc>");
			list.Add("<Yctm_bhqz>" + Yctm_bhqz + "</Yctm_bhqz>");
			list.Add("<Yctm_qzbh>" + Yctm_qzbh + "</Yctm_qzbh>");
			list.Add("<Mrxm>" + Mrxm + "</Mrxm>");
			list.Add("<Hsx_tpdq>" + Hsx_tpdq + "</Hsx_tpdq>");
			list.Add("<Hsx_ztdx>" + Hsx_ztdx + "</Hsx_ztdx>");
			list.Add("<Hsx_wzdq>" + Hsx_wzdq + "</Hsx_wzdq>");
			list.Add("<Lb_xlcdqztz>" + Lb_xlcdqztz + "</Lb_xlcdqztz>");
			list.Add("<Lb_bt>" + Lb_bt + "</Lb_bt>");
			list.Add("<Lb_yj>" + Lb_yj + "</Lb_yj>");
			list.Add("<Lb_cddw>" + Lb_cddw + "</Lb_cddw>");
			list.Add("<Lb_cddwxs>" + Lb_cddwxs + "</Lb_cddwxs>");
			list.Add("<Lb_jtcdqz>" + Lb_jtcdqz + "</Lb_jtcdqz>");
			list.Add("<Lb_xlcdqz>" + Lb_xlcdqz + "</Lb_xlcdqz>");
			list.Add("<Kzdj>" + Kzdj + "</Kzdj>");
			list.Add("<Tqd>" + Tqd + "</Tqd>");
			list.Add("<Mgcs>" + Mgcs + "</Mgcs>");
			list.Add("<Djxs>" + Djxs + "</Djxs>");
			list.Add("<Gujin>" + Gujin + "</Gujin>");
			list.Add("<Yanshenlv>" + Yanshenlv + "</Yanshenlv>");
			list.Add("<Kqyybb>" + Kqyybb + "</Kqyybb>");
			list.Add("<Xsjtbh>" + Xsjtbh + "</Xsjtbh>");
			list.Add("<Xszgs>" + Xszgs + "</Xszgs>");
			list.Add("<Xsxh>" + Xsxh + "</Xsxh>");
			list.Add("<Xszl>" + Xszl + "</Xszl>");
			list.Add("<Myybt>" + Myybt + "</Myybt>");
			list.Add("<Dyfm>" + Dyfm + "</Dyfm>");
			list.Add("<Dyhzfm>" + Dyhzfm + "</Dyhzfm>");
			list.Add("<Dygmz>" + Dygmz + "</Dygmz>");
			list.Add("<Dycd>" + Dycd + "</Dycd>");
			list.Add("<Dyzl>" + Dyzl + "</Dyzl>");
			list.Add("<Dysj>" + Dysj + "</Dysj>");
			list.Add("<Lb_ymsbj>" + Lb_ymsbj + "</Lb_ymsbj>");
			list.Add("<Lb_ymxbj>" + Lb_ymxbj + "</Lb_ymxbj>");
			list.Add("<Lb_ymzbj>" + Lb_ymzbj + "</Lb_ymzbj>");
			list.Add("<Lb_ymybj>" + Lb_ymybj + "</Lb_ymybj>");
			list.Add("<Sfhx>" + Sfhx + "</Sfhx>");
			list.Add("<Spjz>" + Spjz + "</Spjz>");
			list.Add("<Fzblgg>" + Fzblgg + "</Fzblgg>");
			list.Add("<Fzblgs>" + Fzblgs + "</Fzblgs>");
			list.Add("<Blfmbz>" + Blfmbz + "</Blfmbz>");
			list.Add("<Hbxtfd>" + Hbxtfd + "</Hbxtfd>");
			list.Add("<Xhmcybz>" + Xhmcybz + "</Xhmcybz>");
			list.Add("<Lb_bjys>" + Lb_bjys + "</Lb_bjys>");
			list.Add("<Dyhfgx>" + Dyhfgx + "</Dyhfgx>");
			list.Add("<Dysjcsj>" + Dysjcsj + "</Dysjcsj>");
			list.Add("<Dgjzxzj>" + Dgjzxzj + "</Dgjzxzj>");
			list.Add("<Dgjzdcd>" + Dgjzdcd + "</Dgjzdcd>");
			list.Add("<Dgjzxcd>" + Dgjzxcd + "</Dgjzxcd>");
			list.Add("<Dgjzdgs>" + Dgjzdgs + "</Dgjzdgs>");
			list.Add("<Xgjzdgs>" + Xgjzdgs + "</Xgjzdgs>");
			list.Add("<Jtxs>" + Jtxs + "</Jtxs>");
			list.Add("<Gjfhzh>" + Gjfhzh + "</Gjfhzh>");
			list.Add("<GjfhzhStr>" + GjfhzhStr + "</GjfhzhStr>");
			list.Add("<Crjgbjl>" + Crjgbjl + "</Crjgbjl>");
			list.Add("<Arqjwjj>" + Arqjwjj + "</Arqjwjj>");
			list.Add("<Ykhfghz>" + Ykhfghz + "</Ykhfghz>");
			list.Add("<Lb_lpyj>" + Lb_lpyj + "</Lb_lpyj>");
			list.Add("<Lb_lpys>" + Lb_lpys + "</Lb_lpys>");
			list.Add("<Lb_lpbj>" + Lb_lpbj + "</Lb_lpbj>");
			list.Add("<Lpxsfgzf>" + Lpxsfgzf + "</Lpxsfgzf>");
			list.Add("<Lpxszl>" + Lpxszl + "</Lpxszl>");
			list.Add("<Hzllbblbz>" + Hzllbblbz + "</Hzllbblbz>");
			list.Add("<Tjbl2xs>" + Tjbl2xs + "</Tjbl2xs>");
			list.Add("<Tjstsl>" + Tjstsl + "</Tjstsl>");
			list.Add("<Tjtthst>" + Tjtthst + "</Tjtthst>");
			list.Add("<Szsdklbgb>" + Szsdklbgb + "</Szsdklbgb>");
			list.Add("<Xlcdcycts>" + Xlcdcycts + "</Xlcdcycts>");
			list.Add("<Yslxs1>" + Yslxs1 + "</Yslxs1>");
			list.Add("<Yslxs2>" + Yslxs2 + "</Yslxs2>");
			list.Add("<Yslxs3>" + Yslxs3 + "</Yslxs3>");
			list.Add("<Yslxs4>" + Yslxs4 + "</Yslxs4>");
			list.Add("<Xczdzj>" + Xczdzj + "</Xczdzj>");
			list.Add("<Jgdj>" + Jgdj + "</Jgdj>");
			list.Add("<Azhjj>" + Azhjj + "</Azhjj>");
			list.Add("<Gjagjj>" + Gjagjj + "</Gjagjj>");
			list.Add("<Ewmnr>" + Ewmnr + "</Ewmnr>");
			list.Add("<Xswlsj>" + Xswlsj + "</Xswlsj>");
			list.Add("<Llzl>" + Llzl + "</Llzl>");
			list.Add("<Fmdwmc>" + Fmdwmc + "</Fmdwmc>");
			list.Add("<FmdwmcStr>" + FmdwmcStr + "</FmdwmcStr>");
			list.Add("<Fmlogo>" + Fmlogo + "</Fmlogo>");
			list.Add("<Fmyjtp>" + Fmyjtp + "</Fmyjtp>");
			// Closing the root after the last setting keeps every setting inside it, so a new
			// setting has to be added above this line.
			list.Add("</root>");
			// The false argument overwrites the file rather than appending, so the file holds only
			// this save. The text is encoded as UTF-8.
			StreamWriter writer = new StreamWriter(path, false, Encoding.UTF8);
			foreach (string text in list)
			{
				// The escape step is applied to the whole line, tags included, not only to the
				// value.
				writer.WriteLine(Publics.GlobalSetup.EscapeSettingLine(text));
			}
			// Closing flushes the buffered text to disk and releases the file; until then the file
			// content may be incomplete.
			writer.Close();
		}
	}
}
