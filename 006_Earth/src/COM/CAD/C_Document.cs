/*
 * Wraps a document object obtained from C_Apption.ActiveDocument and exposes its utility object,
 * layer collection, command line and variables through late binding on CadObj. Child properties
 * return a fresh wrapper on each read. CreatorSelectionSet first runs the private Delete, then
 * late-gets a member of a collection with one string argument and wraps the result in a
 * C_SelectionSet tied to this document.
 */
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System.Runtime.CompilerServices;

namespace Earth.COM.CAD
{
	public class C_Document : C_Object
	{
		[MethodImpl(MethodImplOptions.NoInlining)]
		internal C_Document(object c)
		{
			eubSsbdK97gmqXthiQ.eUc9bjVI2hakELayvm.mxikRfZzCsitX();
			CadObj = c;
		}

		//Utility
		public C_Utility Utility
		{
			[MethodImpl(MethodImplOptions.NoInlining)]
			get
			{
				return new C_Utility(GetObject(eTx3cVImML9DIa6P9h.etN7ru9NaY2PIZ7XEE.ejmAsiCMZ(984), new object[0]));
			}
		}

		// Layers
		public C_Layers Layers
		{
			[MethodImpl(MethodImplOptions.NoInlining)]
			get
			{
				return new C_Layers(GetObject(eTx3cVImML9DIa6P9h.etN7ru9NaY2PIZ7XEE.ejmAsiCMZ(1002), new object[0]));
			}
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public C_SelectionSet CreatorSelectionSet()
		{
			// Delete runs before the new selection object is requested, and its failures are
			// swallowed, so this step never stops the creation that follows.
			this.Delete();
			object collection = GetObject(eTx3cVImML9DIa6P9h.etN7ru9NaY2PIZ7XEE.ejmAsiCMZ(1018), new object[0]);
			string memberName = eTx3cVImML9DIa6P9h.etN7ru9NaY2PIZ7XEE.ejmAsiCMZ(1048);
			object selection;
			object[] args = new object[1];
			args[0] = eTx3cVImML9DIa6P9h.etN7ru9NaY2PIZ7XEE.ejmAsiCMZ(1058);
			selection = RuntimeHelpers.GetObjectValue(NewLateBinding.LateGet(collection, null, memberName, args, null, null, null));
			return new C_SelectionSet(this, selection);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		private void Delete()
		{
			try
			{
				object cadObject = CadObj;
				string memberName = eTx3cVImML9DIa6P9h.etN7ru9NaY2PIZ7XEE.ejmAsiCMZ(1072);
				object[] args = new object[1];
				args[0] = eTx3cVImML9DIa6P9h.etN7ru9NaY2PIZ7XEE.ejmAsiCMZ(1102);
				// Chains a late-bound get that takes one string argument with a parameterless late
				// call on its result; any exception from either step is discarded by the empty
				// catch.
				NewLateBinding.LateCall(NewLateBinding.LateGet(cadObject, null, memberName, args, null, null, null), null, eTx3cVImML9DIa6P9h.etN7ru9NaY2PIZ7XEE.ejmAsiCMZ(1116), new object[0], null, null, null, true);
			}
			catch
			{
			}
		}
		// Command_ line Submissions
		[MethodImpl(MethodImplOptions.NoInlining)]
		public void SendCommand(string txt)
		{
			C_Document b = this;
			string c = eTx3cVImML9DIa6P9h.etN7ru9NaY2PIZ7XEE.ejmAsiCMZ(1132);
			object[] a = new object[1];
			a[0] = txt;
			// The text is passed unchanged as the only argument of the late call, and nothing is
			// returned.
			b.LateCall(c, a);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public object GetVariable(string n)
		{
			C_Document b = this;
			string c = eTx3cVImML9DIa6P9h.etN7ru9NaY2PIZ7XEE.ejmAsiCMZ(1158);
			object[] a = new object[1];
			a[0] = n;
			// Returns the raw late-bound value without conversion, so the caller must cast it to
			// the expected type.
			return b.LateGet(c, a);
		}
	}
}
