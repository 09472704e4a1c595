/*
 * Holds a COM object in CadObj and reaches its members by name through Visual Basic late binding,
 * so derived classes can read, write and invoke members without compile-time types. Each helper
 * acts on whatever CadObj holds at the time of the call.
 */
using Microsoft.VisualBasic.CompilerServices;
using System.Runtime.CompilerServices;


namespace Earth.COM.CAD
{
    public class C_Object
    {
        internal object CadObj;

        [MethodImpl(MethodImplOptions.NoInlining)]
        protected object GetObject(string name, params object[] vs)
        {
            return NewLateBinding.LateGet(CadObj, null, name, vs, null, null, null);
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        protected object LateGet(string name, params object[] vs)
        {
            object ret;
            // Unlike GetObject, this swallows any exception from the lookup or the call and
            // returns null, so a null result cannot tell a failure from a member that returned
            // nothing.
            try
            {
                ret = NewLateBinding.LateGet(CadObj, null, name, vs, null, null, null);
            }
            catch
            {
                ret = null;
            }
            return ret;
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        protected void LateSet(string name, params object[] vs)
        {
            NewLateBinding.LateSet(CadObj, null, name, vs, null, null);
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        protected object LateCall(string name, params object[] vs)
        {
            return NewLateBinding.LateCall(CadObj, null, name, vs, null, null, null, true);
        }

        public string Handle
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get { return (string)GetObject("Handle"); }
        }
    }

}
