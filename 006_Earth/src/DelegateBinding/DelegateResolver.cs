using System;

namespace DelegateBinding
{
    class DelegateResolver
    {
        internal delegate void ObjectHandler(object o);

        internal static System.Reflection.Module ManifestModule;

        static DelegateResolver()
        {
            ManifestModule = typeof(DelegateResolver).Assembly.ManifestModule;
        }

        internal static void BindFields(int typemdt)
        {
            // 0x02000000 is the TypeDef table prefix, so typemdt is a row number in that table.
            Type type = ManifestModule.ResolveType(0x02000000 + typemdt);
            System.Reflection.FieldInfo[] fields = type.GetFields();
            foreach (System.Reflection.FieldInfo field in fields)
            {
                // A field token already carries the 0x04000000 prefix, so adding 0x06000000 gives
                // a 0x0A000000 MemberRef token.
                System.Reflection.MethodInfo method = (System.Reflection.MethodInfo)ManifestModule.ResolveMethod(field.MetadataToken + 0x06000000);
                field.SetValue(null, Delegate.CreateDelegate(type, method));
            }
        }
    }
}
