namespace Earth.Arith
{
	/// <summary>
	/// A point as the CAD application hands it over: an array of X, Y and Z.
	/// </summary>
	public struct Point3D
	{
		public double X;
		public double Y;
		public double Z;

		public Point3D(double[] p)
		{
			X = p[0];
			Y = p[1];
			Z = p.Length > 2 ? p[2] : 0;
		}

		public static explicit operator double[](Point3D p) { return new double[] { p.X, p.Y, p.Z }; }
	}
}
