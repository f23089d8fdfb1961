/*
 * Binds static delegate fields at run time: initDelegates resolves a type in this assembly's
 * manifest module, then sets each of its public fields to a delegate of that same type over a
 * method resolved by token.
 */
using System;

namespace RuntimeSupport {
    internal class DelegateResolver {
        internal static System.Reflection.Module manifestModule;
        internal static void initDelegates(int typemdt) {
            // typemdt is a row number in the TypeDef table; adding 0x02000000 forms its metadata
            // token.
            System.Type t = manifestModule.ResolveType(0x02000000 + typemdt);
            System.Reflection.FieldInfo[]   fis = t.GetFields();
            foreach (System.Reflection.FieldInfo item in fis) {
                // The method token is derived from the field's own token, so each field maps to
                // one method.
                System.Reflection.MethodInfo m = (System.Reflection.MethodInfo)manifestModule.ResolveMethod(item.MetadataToken + 0x06000000);
                item.SetValue(null, Delegate.CreateDelegate(t, m));

            }
        }
        static DelegateResolver() {
            manifestModule = typeof(DelegateResolver).Assembly.ManifestModule;
        }
        internal delegate void ObjectCallback(object o);
    }
}
