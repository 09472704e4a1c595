/*
 * Wraps a running COM application object found by Connect and reaches its members through the
 * late-bound helpers inherited from C_Object, which act on CadObj. Connect is the only way to
 * build an instance, since the constructor is private, and it returns null rather than throwing
 * when no instance can be obtained. Window changes go through LateSet, while Foreground reads HWND
 * and passes it to a native call.
 */
using System.Runtime.CompilerServices;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace Earth.COM.CAD
{
	public class C_Apption : C_Object
	{
		[MethodImpl(MethodImplOptions.NoInlining)]
		private C_Apption(object c)
		{
			eubSsbdK97gmqXthiQ.eUc9bjVI2hakELayvm.mxikRfZzCsitX();
			CadObj = c;
		}

		// Active Document
		public C_Document ActiveDocument
		{
			[MethodImpl(MethodImplOptions.NoInlining)]
			get
			{
				// Each read builds a new C_Document over the object returned by GetObject, so two
				// reads give two distinct wrappers.
				return new C_Document(GetObject(eTx3cVImML9DIa6P9h.etN7ru9NaY2PIZ7XEE.ejmAsiCMZ(644), new object[0]));
			}
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public void MaxWindow()
		{
			C_Apption b = this;
			string c = eTx3cVImML9DIa6P9h.etN7ru9NaY2PIZ7XEE.ejmAsiCMZ(676);
			object[] a = new object[1];
			// The value 3 is the single argument of the late-bound property set; MinWindow passes
			// 2 in the same way.
			a[0] = 3;
			b.LateSet(c, a);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public void MinWindow()
		{
			C_Apption b = this;
			string c = eTx3cVImML9DIa6P9h.etN7ru9NaY2PIZ7XEE.ejmAsiCMZ(702);
			object[] a = new object[1];
			a[0] = 2;
			b.LateSet(c, a);
		}
		[MethodImpl(MethodImplOptions.NoInlining)]
		public void Foreground()
		{
			// HWND is read from the application on every call, so the handle is fetched fresh each
			// time.
			API.SetForegroundWindow(HWND);
		}
		// HWND
		public int HWND
		{
			[MethodImpl(MethodImplOptions.NoInlining)]
			get
			{
				return Conversions.ToInteger(LateGet(eTx3cVImML9DIa6P9h.etN7ru9NaY2PIZ7XEE.ejmAsiCMZ(728), new object[0]));
			}
		}

		//WindowState
		public int WindowState
		{
			[MethodImpl(MethodImplOptions.NoInlining)]
			get
			{
				return Conversions.ToInteger(LateGet(eTx3cVImML9DIa6P9h.etN7ru9NaY2PIZ7XEE.ejmAsiCMZ(740), new object[0]));
			}
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public static C_Apption Connect(bool msg = true)
		{
			C_Apption result;
			try
			{
				// GetObject with a null path asks for an already running instance of the named
				// class; when none can be obtained, the exception is handled in the catch below.
				object app = RuntimeHelpers.GetObjectValue(Interaction.GetObject(null, eTx3cVImML9DIa6P9h.etN7ru9NaY2PIZ7XEE.ejmAsiCMZ(766)));
				if (app == null)
				{
					// With msg set to false, failure is silent and the caller only sees null.
					if (msg)
					{
						Interaction.MsgBox(eTx3cVImML9DIa6P9h.etN7ru9NaY2PIZ7XEE.ejmAsiCMZ(808), MsgBoxStyle.OkOnly, eTx3cVImML9DIa6P9h.etN7ru9NaY2PIZ7XEE.ejmAsiCMZ(884));
					}
					result = null;
				}
				else
				{
					result = new C_Apption(app);
				}
			}
			catch
			{
				if (msg)
				{
					Interaction.MsgBox(eTx3cVImML9DIa6P9h.etN7ru9NaY2PIZ7XEE.ejmAsiCMZ(896), MsgBoxStyle.OkOnly, eTx3cVImML9DIa6P9h.etN7ru9NaY2PIZ7XEE.ejmAsiCMZ(972));
				}
				result = null;
			}
			return result;
		}
	}
}
