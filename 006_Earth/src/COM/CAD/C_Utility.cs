namespace Earth.COM.CAD
{
	/// <summary>
	/// The document's utility object, and the colour table of the 256 colour indexes as RGB
	/// (0xRRGGBB).
	/// </summary>
	public class C_Utility : C_Object
	{
		public static readonly int[] ColorIndexes = CreateColorIndexes();

		internal C_Utility(object c)
		{
			CadObj = c;
		}

		/// <summary>
		/// 1-7 are the basic colours, 8 and 9 greys; 10-249 run round the hue circle in 24 steps
		/// of ten shades (full and half saturation at five brightnesses); 250-255 are greys.
		/// </summary>
		private static int[] CreateColorIndexes()
		{
			int[] t = new int[256];
			int[] basic = { 0, 0xFF0000, 0xFFFF00, 0x00FF00, 0x00FFFF, 0x0000FF, 0xFF00FF, 0xFFFFFF, 0x808080, 0xC0C0C0 };
			basic.CopyTo(t, 0);
			for (int i = 10; i < 250; i++)
			{
				double h = (i / 10 - 1) * 15 / 60.0, v = new[] { 1, 0.65, 0.5, 0.3, 0.15 }[(i % 10) / 2];
				double s = i % 2 == 0 ? 1 : 0.5, f = h - System.Math.Floor(h);
				double p = v * (1 - s), q = v * (1 - s * f), u = v * (1 - s * (1 - f));
				double[] rgb = new[] { new[] { v, u, p }, new[] { q, v, p }, new[] { p, v, u }, new[] { p, q, v }, new[] { u, p, v }, new[] { v, p, q } }[(int)h % 6];
				t[i] = (int)(rgb[0] * 255) << 16 | (int)(rgb[1] * 255) << 8 | (int)(rgb[2] * 255);
			}
			for (int i = 250; i < 256; i++)
				t[i] = 0x010101 * (51 + (i - 250) * 40);
			return t;
		}
	}
}
