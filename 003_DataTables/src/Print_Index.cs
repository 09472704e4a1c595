/*
 * Shows a print preview of a titled, receipt-style list of paired strings. PrintPriview stores the
 * title and two parallel lists, shows the print dialog, and sets up the page size and page
 * handler. It opens a maximized preview only if that dialog returns OK. PrintDoc_PrintPage lays
 * rows out in three columns per page and keeps its position in the shared counter mouth between
 * pages. The wheel handler steps the preview zoom within fixed limits.
 */
using System;
using System.Collections.Generic;  
using System.Linq;
using System.Windows.Forms;
using System.Drawing.Printing;
using System.Drawing;
namespace DataTables
{  
 //...........小票打印类..............//   
		public class Print_Index 
		{
			PrintDocument PrintDoc = new PrintDocument();
			PageSetupDialog PageSetDlg = new PageSetupDialog ();   		
			PrintDialog PrintDlg = new PrintDialog();              
			PrintPreviewDialog PrintPreviewDlg = new PrintPreviewDialog();      
             //定义打印标题
			private string docstr;
			List<string> m_userhData =new List<string>();
			/// <summary>
			/// Row count is driven by m_userData; m_userhData must have at least as many entries,
			/// or indexing it on the same row throws.
			/// </summary>
			List<string> m_userData = new List<string>();
			Pen drawpen = new Pen(Brushes.Blue, 0.5f);             //定义绘制直线的画笔          
			SolidBrush drawBrush = new SolidBrush(Color.Black);     //定义黑色画刷            
			SolidBrush drawBrush1 = new SolidBrush(Color.FromArgb(150,150,150));       //定义灰色画刷
			StringFormat strformat = new StringFormat();         //定义文本方式   
		    int Startx;                   //定义表格的左边界         
			int Starty;                  //定义表格的上边界          
			float dhigh;              //定义每行的高度         
			int pagewith;                     //定义纸张的可打印宽度          
			int pagehigh;                     //定义纸张的可打印高度           
			float Zoom = 1;                 //定义打印视图的缩放      
			/// <summary>
			/// Carries the next row index from one PrintPage call to the next, so each page
			/// continues where the previous one stopped.
			/// </summary>
			int mouth = 0;               //定义当前打印到的数据行
			//*************************************************************************//
			
			//调用打印预览
		 public void PrintPriview(string xm_bw, List<string> lis1, List<string> lis2)
        {
			try
			{
				docstr=xm_bw;
				m_userData=lis1;
				m_userhData = lis2;
			    strformat.Alignment=StringAlignment.Center;   //文字水平居中           
				strformat.LineAlignment=StringAlignment.Center;
				strformat.Trimming = StringTrimming.EllipsisCharacter;   //以省略号来表示一行文字的结尾  
				//打印并显示 
				PrintDlg.Document = PrintDoc;          //通过PrintDialog控件保存的PrintDocument对象           
				PrintDlg.AllowSomePages = true;        //通过PrintDialog控件设置--页：Controls to        
				PrintDlg.AllowSelection = true;        //通过PrintDialog控件设置--书签：Controls to         
				// The dialog result is kept for later, and the rest of the setup runs whatever was
				// chosen.
				DialogResult DR = PrintDlg.ShowDialog();     //弹出打印对话框，在对话框中选择的页、书签等参数保存在PrintDoc的PasSettings属性中       
				//设置打印预览的最大化和图标显示				              
				string Iconstr = Publics.EssInfo.confPath + "\\power.ico";
				if (System.IO.File.Exists(Iconstr)) PrintPreviewDlg.Icon = new Icon(Iconstr);
				PageSetDlg.Document = PrintDoc;                        //通过PageSetupDialog控件保存的PrintDocument对象                      
				// The page setup dialog is never shown, so its current page settings become the
				// document defaults as they stand.
				PrintDoc.DefaultPageSettings = PageSetDlg.PageSettings;       //通过PageSetupDialog控件设置的页面信息保存在PtintDocument的DefaultPageSettings属性中            
				Startx = 40;                                //表格的左边距           
				Starty = 80;                                //表格的上边距             
				dhigh = 60;             //表格的行高   
				// Layout uses the full page bounds rather than the margin bounds.
				pagewith = this.PrintDoc.DefaultPageSettings.Bounds.Width;      //打印页的宽度            
				pagehigh = this.PrintDoc.DefaultPageSettings.Bounds.Height;     //打印页的高度 
				//绑定打印页事件函数               
				PrintDoc.PrintPage -= new PrintPageEventHandler(this.PrintDoc_PrintPage);
				PrintDoc.PrintPage += new PrintPageEventHandler(this.PrintDoc_PrintPage);           
				PrintDoc.DocumentName = "DataPrinter";     //设置要打印的文档名称 
                //绑定窗口鼠标事件
                PrintPreviewDlg.MouseWheel += new MouseEventHandler(PrintPreviewDlg_MouseWheel);
				if (DR == DialogResult.OK)    
				{ 
				    PrintPreviewDlg.Document = PrintDoc;  
					PrintPreviewDlg.WindowState = FormWindowState.Maximized;
					PrintPreviewDlg.PrintPreviewControl.Zoom = 1.0;                  //设置打印预览的显示比例为100%             
					PrintPreviewDlg.ShowDialog();
				}
			}
			catch (Exception E)
			{
				MessageBox.Show (E.Message + "打印预览出错，请排查问题再执行打印预览操作！");                 
			 }
		}
		 //鼠标事件处理
         private void PrintPreviewDlg_MouseWheel(object sender, MouseEventArgs e)
         {
             int num; bool ok = false;
             // 获取当前 预览窗口
             PrintPreviewControl tmppreview = PrintPreviewDlg.PrintPreviewControl;
 
             // Each wheel event moves zoom by 0.1 whatever its Delta size, e.g. 1.0 becomes 1.1 on
             // one notch up.
             num = e.Delta;   //滚轮数值Delte变量赋值，滚轮值是120的整数倍
             if (num > 0)  // 滚轮 放大预览
             {
                 if (Zoom >= 2) ok = true;
                 else Zoom += 0.1f;
             }
             else if (num < 0) //滚轮 缩小预览
             { 
                 if (Zoom <= 0.3) ok = true;
                 else Zoom -= 0.1f;
             }
             else ok = true;
             if (ok) return;  //已经是最大或最小预览则不做改变
             tmppreview.Zoom = Zoom; //改变预览窗口的预览大小
         }
			 
		 //打印文档实现函数
		 void PrintDoc_PrintPage(object sender, PrintPageEventArgs e)
		  {
			  int posX, posY,i;
			  Font fon;
			  bool isok;
			  //绘制表头
			  fon = new Font("仿宋", 16, FontStyle.Bold);
			  // Relies on the centered StringFormat set in PrintPriview, so that method must run
			  // before any page is drawn.
			  e.Graphics.DrawString(docstr,fon, drawBrush, new PointF(e.PageBounds.Width / 2 - 10, this.Starty - 25), strformat);
			  fon = new Font("黑体", 12, FontStyle.Regular);
			  posX = Startx;
			  // Columns start at x = 40, 290 and 540, and each row's second string sits 190 to the
			  // right.
			  for (i = 0; i < 3; i++)
			  {
				 posY = Starty;
				  // Rows are 35 apart from y = 80 while y ≤ pagehigh − 60; for a page height of
				  // 1100 that gives 28 rows per column, 84 per page.
				  while (posY <= this.pagehigh - dhigh)
				  {
					  // Running out of data leaves the remaining columns empty, but their divider
					  // lines are still drawn.
					  if (m_userData.Count<=mouth) break;
					  e.Graphics.DrawString(m_userData[mouth], fon, drawBrush, posX, posY);
					  e.Graphics.DrawString(m_userhData[mouth], fon, drawBrush, posX + 190, posY);
					  posY = posY + 35;
					  mouth++;
				  }
				  posX += 250;
				  //绘制分栏竖线
				  if (i < 2)
				  {
					  // Places dividers at x = 280 and 530, just left of the next column.
					  e.Graphics.DrawLine(drawpen, posX - 10, this.Starty, posX - 10, this.pagehigh - dhigh);
				  }
			  }
			  //判断是否还有需要打印的数据
			  isok = mouth >= m_userData.Count;
			  if (isok)
			  {
				  // Resetting lets a later rendering of the same document, such as printing after
				  // the preview, start again from the first row.
				  mouth = 0;
				  e.HasMorePages = false;
			  }
			  else
			  {
				  e.HasMorePages = true;
			  }
		}
    }
}
