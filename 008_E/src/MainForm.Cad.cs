/*
 * Four form event handlers that move data between an Acad session and the template grid.
 * BuildRebarSchedule runs prompt rounds on one Acad instance and adds at most one grid row per
 * round through DataToDataGridView. Each row is built from three delimited strings gathered either
 * as string pairs from GetStrings or as typed identifiers looked up with template.GetValue.
 * PickRebarPoints writes picked values into the current cell, and ResetAndMarkSaved recomputes the
 * grid and marks it saveable. CountMatchingRows scans rows for a cell pattern and hands each match
 * to CalculateColumnTotal.
 */
using System;
using System.Windows.Forms;
using DataTables;
using Publics;
using System.Text;
using System.Windows.Forms.VisualStyles;
using FilesList;
using CryptoUtilities;
namespace E筋模板
{
	public partial class MainForm:Form
	{
		///<summary>
		///生成
		///</summary>
		/// 
		void BuildRebarSchedule(object d, EventArgs e)
		{
			Acad acad;
			acad = new Acad();
			// If activation fails the handler returns at once, so the Status(1) call after the
			// loop is not reached.
			if(!acad.Activate(null))
			{
				return;
			}
			float moren_kuandu=template.TextToNum((string)GetControlCaption(inputBox));
			// A nonzero input-box width is used for every entry; a zero width makes each round
			// prompt for its own width.
			float kuandu=moren_kuandu;
			int n=1;
			// n caps the session at 99 rounds, and the accumulators are declared inside the try so
			// each round starts empty.
			while(n<100)
			{
				try
				{
					int flag = acad.GetInt(CryptoHelper.DecodeString(2866),1);
					// Zero ends the session, 1 and 3 read string pairs, and 2 and 4 read
					// identifiers; any other value does nothing but still uses up a round.
					if(flag==0)
					{
						break;
					}
					string fangshi="";
					string gongshi="";
					string field="";
					string bianhao="";
					if(moren_kuandu==0f)
					{
						string kuandu_str=acad.GetString(CryptoHelper.DecodeString(2968),CryptoHelper.DecodeString(2986));
						kuandu=template.TextToNum(kuandu_str);
					}
					if(flag==1||flag==3)
					{
						int i=1;
						// At most 19 entries are read, and if the limit is reached without an
						// empty entry, no row is written for this round.
						while(i < 20)
						{
							string[] user_bgs=acad.GetStrings(1f,20f,1,300f);
							// An empty first string ends the entry loop, and if gongshi is still
							// three characters or shorter nothing is written.
							if(user_bgs[0]==null||GetTextLength(user_bgs[0])<=0)
							{
								if(GetTextLength(gongshi)<=3)
								{
									break;
								}
								if(flag==1)
								{
									fangshi=CryptoHelper.DecodeString(3030);
									gongshi=(string)JoinFourStrings(gongshi.Substring(1),CryptoHelper.DecodeString(3040),bianhao.Substring(1),CryptoHelper.DecodeString(3048));
								}
								else
								{
									fangshi=CryptoHelper.DecodeString(3054);
									gongshi=(string)JoinFourStrings(gongshi.Substring(1),CryptoHelper.DecodeString(3064),bianhao.Substring(1),CryptoHelper.DecodeString(3072));
								}
								field=(string)JoinThreeStrings(CryptoHelper.DecodeString(3082),field.Substring(1),CryptoHelper.DecodeString(3090));
								template.DataToDataGridView(false,fangshi,1,gongshi,field,"");
								break;
							}
							gongshi=(string)JoinObjectArray(new object[]{gongshi,CryptoHelper.DecodeString(2996),user_bgs[1],CryptoHelper.DecodeString(3004),kuandu});
							field=(string)JoinObjectArray(new object[]{field,CryptoHelper.DecodeString(3012),user_bgs[0],CryptoHelper.DecodeString(3018),kuandu});
							bianhao=(string)JoinThreeStrings(bianhao,CryptoHelper.DecodeString(3024),user_bgs[0]);
							i++;
						}
					}
					else if(flag==2||flag==4)
					{
						int i=1;
						while(i < 20)
						{
							string dqbh=acad.GetString(CryptoHelper.DecodeString(3096),"");
							// The terminator text here plays the role the empty entry plays in the
							// 1/3 branch.
							if(IsSameText(dqbh,CryptoHelper.DecodeString(3146)))
							{
								if(GetTextLength(gongshi)<=3)
								{
									break;
								}
								if(flag==2)
								{
									fangshi=CryptoHelper.DecodeString(3152);
									gongshi=(string)JoinFourStrings(gongshi.Substring(1),CryptoHelper.DecodeString(3162),bianhao.Substring(1),CryptoHelper.DecodeString(3170));
								}
								else
								{
									fangshi=CryptoHelper.DecodeString(3176);
									gongshi=(string)JoinFourStrings(gongshi.Substring(1),CryptoHelper.DecodeString(3186),bianhao.Substring(1),CryptoHelper.DecodeString(3194));
								}
								field=(string)JoinThreeStrings(CryptoHelper.DecodeString(3204),field.Substring(1),CryptoHelper.DecodeString(3212));
								template.DataToDataGridView(false,fangshi,1,gongshi,field,"");
								break;
							}
							// Each identifier contributes two template.GetValue lookups plus the
							// width.
							gongshi=(string)JoinObjectArray(new object[]{gongshi,CryptoHelper.DecodeString(3218),template.GetValue(dqbh,CryptoHelper.DecodeString(3226),0),
							                                	CryptoHelper.DecodeString(3232),template.GetValue(dqbh,CryptoHelper.DecodeString(3238),1),CryptoHelper.DecodeString(3244),kuandu});
							field=(string)JoinObjectArray(new object[]{field,CryptoHelper.DecodeString(3256),dqbh,CryptoHelper.DecodeString(3262),kuandu});
							bianhao=(string)JoinThreeStrings(bianhao,CryptoHelper.DecodeString(3268),dqbh);
							i++;
						}
					}
				}
				catch (Exception ex)
				{
					// A failure only aborts the current round; after the message the loop
					// continues with the next round.
					acad.Status(1);
					ShowMessageWithButtons(GetErrorMessage(ex),CryptoHelper.DecodeString(3274),MessageBoxButtons.OK,MessageBoxIcon.Asterisk);
				}
				// Runs after every round, whether or not it failed, and Status(1) after the loop
				// closes the session.
				acad.Status(-1);
				n++;
			}
			acad.Status(1);
		}
		///<summary>
		///计算
		///</summary>
		/// 
		void ResetAndMarkSaved(object d, EventArgs e)
		{
			// The grid is recomputed first, then saving is enabled and the global save flag set.
			ComputeGridData(template,template,-1, 30);
			SetItemEnabled(SaveButton, true);
			global::DataTables.TableSetup.bool_save=true;
		}
		void PickRebarPoints(object sender, EventArgs e)
		{
			var acad = new Acad();
			if (!acad.Activate(null))
			{
				return;
			}
			var prompetkg = acad.PickTool(20, 300);
			acad.Status(1);
			
			// An empty pick leaves the current cell and the save button unchanged; otherwise all
			// picked items are joined into the cell.
			if (prompetkg.Count>0)
			{
				SetCellValue(GetCurrentCell(template),string.Join(CryptoHelper.DecodeString(3286),prompetkg));
				SetItemEnabled(SaveButton, true);
			}
		}
		void CountMatchingRows(object d, EventArgs e)
		{
			// With fewer than three rows nothing is scanned, and the last row is never checked.
			if(GetRowCount(template)<3)
			{
				return;
			}
			int rows_num=GetRowCount(template)-1;
			for(int x=0;x<rows_num;x++)
			{
				// A row is processed only if its first two named cells are empty, the third is
				// not, and the fourth matches the pattern.
				if(!IsSameText(JoinValues(GetCellValue(GetCellByName(template,CryptoHelper.DecodeString(3292),x))),""))
				{
					continue;
				}
				if(!IsSameText(JoinValues(GetCellValue(GetCellByName(template,CryptoHelper.DecodeString(3300),x))),""))
				{
					continue;
				}
				if(!IsDifferentText(JoinValues(GetCellValue(GetCellByName(template,CryptoHelper.DecodeString(3308),x))),""))
				{
					continue;
				}
				if(!IsPatternMatch(JoinValues(GetCellValue(GetCellByName(template,CryptoHelper.DecodeString(3320),x))),CryptoHelper.DecodeString(3332)))
				{
					continue;
				}
				SetFirstVisibleRow(template,x);
				// The index is replaced by the value CalculateColumnTotal returns, and the loop
				// then adds one, so rows it covered are not scanned again.
				x=CalculateColumnTotal(x,rows_num);
			}
		}
	}
}
