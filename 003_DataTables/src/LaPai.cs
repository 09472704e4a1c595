/*
 * Defines two label-sheet elements, one showing text and one showing a picture, each filling the
 * rectangle between a start and an end point. Each writes an integer type tag, the two points and
 * its payload to a file stream. Its stream constructor reads back the points and then the payload,
 * in that order, after the tag has been read. Drawing multiplies the stored coordinates by a zoom
 * factor. Hit testing checks the unzoomed rectangle before deferring to the base class.
 */
using Publics;
using System;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.IO;
using System.Windows.Forms;

namespace DataTables
{
	public class LaPai_String : LaPai_Rectangle
	{
		public string text;

		public LaPai_String() { }

		/// <summary>Reads the points and the text that follow the type tag.</summary>
		public LaPai_String(FileStream f) : base(f) { text = f.ReadString(); }

		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		public override void Write(FileStream f)
		{
			// Tag 3 marks a text element, and the fields after it must stay in the order the
			// stream constructor reads them: points first, then text.
			inFile.WriteInt32(f, 3);
			inFile.WritePointF(f, Spoint);
			inFile.WritePointF(f, Epoint);
			inFile.WriteString(f, text);
		}

		[Category("属性")]
		[Description("可用关键字：简图、标题、栋号、楼层_料表、料牌页脚、序号、规格、根数、下料长度、重量、分隔字符、构件名称、归并序号、备注、二维码、条码")]
		[DisplayName("内容")]
		public string Text
		{
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
			get
			{
				return text;
			}
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
			set
			{
				// Surrounding whitespace is trimmed on every assignment; because Trim is called
				// directly on the value, assigning null throws.
				text = value.Trim();
				if (string.IsNullOrEmpty(text))
				{
					text = "".Replace("\t", "");
				}
			}
		}

		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		public override void Draw(Graphics g, float z)
		{
			float left = Spoint.X * z;
			float top = Spoint.Y * z;
			float width = (Epoint.X - Spoint.X) * z;
			float height = (Epoint.Y - Spoint.Y) * z;
			// The font size equals the zoomed box height, so the measured size shows how far the
			// string overflows the box at that size.
			SizeF sizeF = g.MeasureString(Text, new Font("".Replace("\t", ""), height));
			// Each axis shrinks only on overflow: a 100-wide box with a 200-wide measured string
			// gives scaleX 0.5, while an 80-wide string keeps scale 1.
			float scaleX = sizeF.Width > width ? width / sizeF.Width : 1f;
			float scaleY = sizeF.Height > height ? height / sizeF.Height : 1f;
			// A string narrower than the box is centred horizontally, for example (100 - 80) * 0.5
			// = 10 units of offset; there is no vertical centering.
			if (sizeF.Width <= width)
			{
				left += (width - sizeF.Width) * 0.5f;
			}
			// The transform is saved here and restored after drawing so the translate and scale do
			// not carry over to elements drawn later.
			Matrix matrix = g.Transform.Clone();
			g.TranslateTransform(left, top);
			g.ScaleTransform(scaleX, scaleY);
			Color color = Color.Black;
			string[] keywords = new string[17]
			{
				"".Replace("\t", ""), "".Replace("\t", ""), "".Replace("\t", ""), "".Replace("\t", ""), "".Replace("\t", ""),
				"".Replace("\t", ""), "".Replace("\t", ""), "".Replace("\t", ""), "".Replace("\t", ""), "".Replace("\t", ""),
				"".Replace("\t", ""), "".Replace("\t", ""), "".Replace("\t", ""), "".Replace("\t", ""), "".Replace("\t", ""),
				"".Replace("\t", ""), "".Replace("\t", "")
			};
			foreach (string keyword in keywords)
			{
				if (Text.Contains("".Replace("\t", "") + keyword))
				{
					color = Color.Crimson;
					break;
				}
			}
			RectangleF layoutRectangle = new RectangleF(0f, 0f, sizeF.Width, sizeF.Height);
			g.DrawString(Text, new Font("".Replace("\t", ""), height), new SolidBrush(color), layoutRectangle);
			g.Transform = matrix;
			if (Sele)
			{
				drawBox(g, z, false);
				drawPoint(g, z);
			}
		}

		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		public override bool Select(PointF pt, float w)
		{
			// The test is inclusive and assumes Spoint is the top-left corner; if it is not, the
			// check fails and the base class decides with tolerance w.
			if (pt.X >= Spoint.X && pt.X <= Epoint.X && pt.Y >= Spoint.Y && pt.Y <= Epoint.Y)
			{
				return true;
			}
			return base.Select(pt, w);
		}
	}

	public class LaPai_Image : LaPai_Rectangle
	{
		public Image image;

		public LaPai_Image() { }

		/// <summary>Reads the points and the picture that follow the type tag.</summary>
		public LaPai_Image(FileStream f) : base(f) { image = f.ReadImage(); }

		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		public override void Write(FileStream f)
		{
			// Tag 4 marks an image element, followed by the two points and the picture.
			inFile.WriteInt32(f, 4);
			inFile.WritePointF(f, Spoint);
			inFile.WritePointF(f, Epoint);
			inFile.WriteImage(f, image);
		}

		[Category("属性")]
		[DisplayName("图片")]
		public Image Image
		{
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
			get
			{
				return image;
			}
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
			set
			{
				image = value;
			}
		}

		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		public override void Draw(Graphics g, float z)
		{
			Image drawImage;
			if (Image != null)
			{
				drawImage = Image;
			}
			else
			{
				// When no picture is set, a placeholder bitmap is loaded from a file under the
				// user path on every draw.
				drawImage = new Bitmap(EssInfo.userPath + "db_png\\aItemImage\\" + ".png");
			}
			g.DrawImage(drawImage, Spoint.X * z, Spoint.Y * z, Width * z, Heigth * z);
			// Only the temporary placeholder is disposed; the element's own image stays alive for
			// later draws and writes.
			if (drawImage != Image)
			{
				drawImage.Dispose();
			}
			if (Sele)
			{
				drawBox(g, z, false);
				drawPoint(g, z);
			}
		}

		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		public override bool Select(PointF pt, float w)
		{
			if (pt.X >= Spoint.X && pt.X <= Epoint.X && pt.Y >= Spoint.Y && pt.Y <= Epoint.Y)
			{
				return true;
			}
			return base.Select(pt, w);
		}
	}
}
