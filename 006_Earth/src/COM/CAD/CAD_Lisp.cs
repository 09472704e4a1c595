namespace Earth.COM.CAD
{
	/// <summary>
	/// Lisp put after "(progn" to hand a dimension's data back through Lisp variables: LDP gets the
	/// two extension line origins and the definition point (DXF groups 13, 14, 10) as six
	/// comma-separated numbers, LDR the rotation (group 50).
	/// </summary>
	internal static class CAD_Lisp
	{
		private static string Ent(string handle)
		{
			return "(entget (handent \"" + handle + "\"))";
		}

		internal static string dimpoint(string handle)
		{
			string r = "(setq LDE " + Ent(handle) + " LDP \"\")";
			foreach (int g in new[] { 13, 14, 10 })
				r += "(setq LDP (strcat LDP (if (= LDP \"\") \"\" \",\") (rtos (cadr (assoc " + g + " LDE)) 2 8) \",\" (rtos (caddr (assoc " + g + " LDE)) 2 8)))";
			return r;
		}

		internal static string dimrotation(string handle)
		{
			return "(setq LDR (cdr (assoc 50 " + Ent(handle) + ")))";
		}
	}
}
