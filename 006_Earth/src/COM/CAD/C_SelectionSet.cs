namespace Earth.COM.CAD
{
	/// <summary>
	/// A named selection set of a document.
	/// </summary>
	public class C_SelectionSet : C_Object
	{
		private C_Document _Document;

		internal C_SelectionSet(C_Document doc, object c)
		{
			_Document = doc;
			CadObj = c;
		}
	}
}
