/*
 * Labels each straight segment of an entity's vertex list with its length, placing text of height
 * s near the segment midpoint and rotating it to the segment's angle.
 */
using System.Windows.Forms;
using Earth;

namespace Publics
{
	public partial class Acad : Methods
	{
		private void BuildCurveLayout(ToCAD.Entity e, float s)
		{ 
			double[] P1, P, O;
			int i;
			double x, y, l;
			string t;
			double[] P2;
			double SrcAng;
			int k;
			double[] pO;

			P = new double[3];
			P1 = null;
			if (!IsClosed(e))
			{ 
				P1 = (double[])GetCoordinates(e);
			}
			else
			{ 
				O = (double[])GetCoordinates(e);
				// Closed entities get their first vertex appended, so the closing segment is
				// labelled too; three vertices (six values) become eight values and three
				// segments.
				P1 = new double[O.Length + 2];
				CopyArrayTo(O, P1, 0);
				P1[O.Length] = O[0];
				P1[O.Length + 1] = O[1];
			} 

			// Coordinates are flat x,y pairs; stopping before Length-3 keeps i+3 in range.
			for (i = 0; i < P1.Length - 3; i += 2)
			{
				x = AbsoluteValue(P1[i + 2] - P1[i]);
				y = AbsoluteValue(P1[i + 3] - P1[i + 1]);
				l = SquareRoot(x * x + y * y);
				t = (string)ConcatObject((object)ceiling(l, 5));

				pO = new double[3];
				pO[0] = P1[i];
				pO[1] = P1[i + 1];
				P2 = new double[3];
				P2[0] = P1[i + 2];
				P2[1] = P1[i + 3];

				SrcAng = GetAngleFromXAxis(pO, P2);
				k = GetStringLength(t);

				P[0] = (pO[0] + P2[0]) / 2;
				P[1] = (pO[1] + P2[1]) / 2;

				P = CalTranslatedPoint(P, SrcAng, s * 0.25, k * s * 0.3);
				currentEntity = (ToCAD.Entity)CreateText(t, P, s);
				RotateEntity(currentEntity, P, SrcAng);
			}
		}
	}
}
