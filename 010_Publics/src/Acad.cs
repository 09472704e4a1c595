/*
 * Wraps calls inherited from Methods into CAD helpers for connecting, setting window state,
 * playing prompts, building selection sets, working with angles, prompting for input with
 * defaults, setting text styles and managing layers. ConnectCAD applies the text style through
 * TextTypy once the application is connected. The two prompt paths share static members: NewBoFang
 * creates the speech synthesizer that the speech branch of RunConfiguredSoundPrompt later cancels
 * and speaks through. The layer methods take a fresh layer count and fetch each layer by index on
 * every pass through their loops.
 */
using System.Runtime.CompilerServices;
using System.Windows.Forms;
using ToCAD;

namespace Publics
{
	public partial class Acad : Methods
	{
		private Entity currentEntity;

		private Entity CurrentPolyline;

		private Entity CurrentLine;

		private Entity CurrentArc;

		private static System.Speech.Synthesis.SpeechSynthesizer speech;

		private static System.Media.SoundPlayer soundPlayer;

		[MethodImpl(MethodImplOptions.NoInlining)]
		public bool ConnectCAD(GlobalSetup Gsetup = null)
		{
			bool result;
			// Gsetup is never read, because the style comes from the static GlobalSetup fields.
			// TextTypy's result does not change the return value, so only the connection decides
			// it.
			if (ConnectApplication(true, true))
			{
				this.TextTypy(GlobalSetup.AnnotationColor, GlobalSetup.AnnotationWidth);
				result = true;
			}
			else
			{
				result = false;
			}
			return result;
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public void SetWindow(int wid)
		{
			try
			{
				// A wid of 1 minimizes the window and -1 maximizes it. Any other value does
				// nothing, and any exception is swallowed.
				bool canShow = wid != 1;
				if (canShow)
				{
					if (wid == -1)
					{
						MaximizeWindow();
					}
				}
				else
				{
					MinimizeWindow();
				}
			}
			catch
			{
			}
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public static bool NewBoFang()
		{
			bool result;
			try
			{
				// Each call replaces the stored synthesizer and speaks an empty string through it.
				// Returns false if either step throws.
				Acad.speech = new System.Speech.Synthesis.SpeechSynthesizer();
				SpeakTextAsync(Acad.speech, "");
				result = true;
			}
			catch
			{
				result = false;
			}
			return result;
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public static bool BoFang(string txt)
		{
			bool result;
			try
			{
				// Returns whatever IsObjectValid reports for txt, or false if that call throws.
				result = IsObjectValid(txt);
			}
			catch
			{
				result = false;
			}
			return result;
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		private static bool RunConfiguredSoundPrompt(object str)
		{
			bool result = false;
			// When prompts are disabled, nothing plays and the result is false.
			if (!GlobalSetup.EnablePrompt)
			{
				return result;
			}
			// A sound file is used when SystemPrompt is off or str equals either of two table
			// strings. In every other case str is spoken.
			bool useSoundFile = !GlobalSetup.SystemPrompt
				|| !IsStringDifferent(str, StringTable.StringLookup.GetString(10816))
				|| !IsStringDifferent(str, StringTable.StringLookup.GetString(10828));
			if (useSoundFile)
			{
				// The path joins confPath, str and a table suffix. If no file exists there, the
				// method returns false.
				string path = (string)ConcatThreeStrings(EssInfo.confPath, str, StringTable.StringLookup.GetString(10842));
				if (FileExists2(path))
				{
					SetSoundLocation(Acad.soundPlayer, path);
					LoadSoundAsync(Acad.soundPlayer);
					PlaySound(Acad.soundPlayer);
					result = true;
				}
			}
			else
			{
				// Cancelling first keeps a new prompt from waiting behind one still being spoken.
				CancelSpeech(Acad.speech);
				SpeakTextAsync(Acad.speech, str);
				result = true;
			}
			return result;
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		private SelectionSet CreateSelectionSet()
		{
			SelectionSet se = new SelectionSet();
			PromptSelection(se);
			return se;
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		private static SelectionSet BuildSelectionSet(object ename, object FilterType)
		{
			SelectionSet se = new SelectionSet();
			// The filter arrays hold one entry, code 0 with ename, plus code 8 with FilterType
			// only when FilterType is non-empty. In DXF filters, 0 matches the entity type and 8
			// matches the layer. For example, FilterType "" gives gpcd {0} and gpdt {ename}.
			int count = 1;
			bool hasFilter = IsStringDifferent(FilterType, "");
			if (hasFilter)
			{
				count++;
			}
			short[] gpcd = new short[count];
			object[] gpdt = new object[count];
			gpcd[0] = 0;
			gpdt[0] = ename;
			if (IsStringDifferent(FilterType, ""))
			{
				gpcd[1] = 8;
				gpdt[1] = FilterType;
			}
			PromptFilteredSelection(se, gpcd, gpdt);
			return se;
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public double PointToRadian(double[] ptSt, double[] ptEd)
		{
			return GetAngleFromXAxis(ptSt, ptEd);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		private double NormalizeAngle(double x)
		{
			double zjh = x;
			// Angles above π become |x − 2π|, so 4.712 (3π/2) gives 1.571. Inputs from 0 to 2π
			// therefore end up between 0 and π.
			bool ok = x > 3.141592653589793;
			if (ok)
			{
				zjh = AbsoluteValue(zjh - 6.283185307179586);
			}
			return zjh;
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public int PromptInputNumber(string info, int num)
		{
			// A parse result of -1 falls back to num, so an entered -1 also yields the default.
			int listnum = ParseInteger(info);
			bool flag = listnum == -1;
			if (flag)
			{
				listnum = num;
			}
			return listnum;
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public string PromptInputString(string info, string str)
		{
			// An empty reply returns the default str.
			string txt = (string)GetUserString(false, info);
			bool flag = txt == "";
			if (flag)
			{
				txt = str;
			}
			return txt;
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public void PromptMessage(string info)
		{
			try
			{
				// info goes to GetEntityByName and the result is discarded, along with any
				// exception.
				GetEntityByName(info);
			}
			catch
			{
			}
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public bool TextTypy(string bzys, float bzzk)
		{
			bool ys = false;
			try
			{
				// Only "GB", "TZ" and "XY" assign a font. Any other name leaves ys false, so width
				// and activation are skipped.
				TextStyle tsty = (TextStyle)CreateTextStyle(bzys);
				bool flag = bzys == "GB";
				if (flag)
				{
					SetTextStyleFont(tsty, new FontType("chineset.shx"));
					ys = true;
				}
				else
				{
					bool flag2 = bzys == "TZ";
					if (flag2)
					{
						SetTextStyleFont(tsty, new FontType("romand.shx"));
						ys = true;
					}
					else
					{
						bool flag3 = bzys == "XY";
						if (flag3)
						{
							try
							{
								SetTextStyleFontFile(tsty, "HCXinZhong.shx");
								SetTextStyleBigFontFile(tsty, "hztxt.shx");
								ys = true;
							}
							catch
							{
								// SetWindow(1) minimizes the window before the message box
								// appears. The method then returns false.
								this.SetWindow(1);
								ShowMessage2("文字样式设置失败,请先加载资源文件 \"XYCAD.shx\"", StringTable.StringLookup.GetString(11020), MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
							}
						}
					}
				}
				if (ys)
				{
					SetTextStyleWidth(tsty, bzzk);
					SetActiveTextStyle(bzys);
				}
			}
			catch
			{
			}
			return ys;
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public string ReplacePlaceholders(string pj, string yjg, string ejg, string sjg, string sijg)
		{
			// Each step passes pj, one argument and a table string to ReplaceText2 in the fixed
			// order sijg, sjg, ejg, yjg. Each step works on the previous step's output.
			pj = (string)ReplaceText2(pj, sijg, StringTable.StringLookup.GetString(11032));
			pj = (string)ReplaceText2(pj, sjg, StringTable.StringLookup.GetString(11038));
			pj = (string)ReplaceText2(pj, ejg, StringTable.StringLookup.GetString(11044));
			pj = (string)ReplaceText2(pj, yjg, StringTable.StringLookup.GetString(11050));
			return pj;
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public void AddLayer(string layerName, int color = -1)
		{
			// The default color of -1 leaves the layer's color unchanged. The layer always becomes
			// active.
			Layer lay = (Layer)AddLayer2(layerName);
			bool flag2 = color > -1;
			if (flag2)
			{
				SetLayerColor(lay, color);
			}
			SetActiveLayer(layerName);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public void AsCurrentLayer(string layerName)
		{
			SetActiveLayer(layerName);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public void ShowOrOffAllLayer(bool OnOff)
		{
			for (int i = 0; i < GetLayerCount(); i++)
			{
				SetLayerOn(GetLayerByIndex(i), OnOff);
			}
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public void ShowOrOffLayer(string[] layerName, bool OnOff)
		{
			int k1 = 0;
			while (k1 < layerName.Length)
			{
				int k2 = 0;
				while (k2 < GetLayerCount())
				{
					// Each name acts only on the first layer that matches it. Names with no match
					// are skipped.
					bool ok = IsEqualString2(layerName[k1], GetLayerName2(GetLayerByIndex(k2)));
					if (ok)
					{
						SetLayerOn(GetLayerByIndex(k2), OnOff);
						break;
					}
					k2++;
				}
				k1++;
			}
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public void CloseOtherLayer(string[] layerName, bool OnOff)
		{
			int k1 = 0;
			while (k1 < GetLayerCount())
			{
				bool found = false;
				int k2 = 0;
				while (k2 < layerName.Length)
				{
					// Layers whose name passes StringContains with any listed entry are left
					// alone. Every other layer is set to OnOff.
					bool ok = StringContains(layerName[k2], GetLayerName2(GetLayerByIndex(k1)));
					if (ok)
					{
						found = true;
						break;
					}
					k2++;
				}
				if (!found)
				{
					SetLayerOn(GetLayerByIndex(k1), OnOff);
				}
				k1++;
			}
		}
	}
}
