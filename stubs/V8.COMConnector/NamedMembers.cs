// Stand-in for 1C:Enterprise: the objects of an external connection have properties named by the
// infobase (catalogs, enum values, columns), which callers read by name through reflection. Such
// objects are made of a subclass, emitted at run time, with one property per name.
using System;
using System.Collections.Generic;
using System.Reflection;
using System.Reflection.Emit;

namespace V8
{
    public abstract class NamedMembers
    {
        private static readonly ModuleBuilder module = AppDomain.CurrentDomain
            .DefineDynamicAssembly(new AssemblyName("V8.COMConnector.Members"), AssemblyBuilderAccess.Run)
            .DefineDynamicModule("V8.COMConnector.Members");
        private static readonly Dictionary<string, Type> types = new Dictionary<string, Type>();

        /// <summary>The value of the property called name.</summary>
        protected abstract object Member(string name);

        /// <summary>A new T whose subclass has a property for each of names.</summary>
        internal static T Create<T>(string[] names) where T : NamedMembers
        {
            string key = typeof(T).FullName + ":" + string.Join("|", names);
            Type type;
            lock (types)
            {
                if (!types.TryGetValue(key, out type))
                {
                    TypeBuilder builder = module.DefineType(typeof(T).Name + types.Count, TypeAttributes.Public | TypeAttributes.Class, typeof(T));
                    builder.DefineDefaultConstructor(MethodAttributes.Public);
                    MethodInfo member = typeof(NamedMembers).GetMethod("Member", BindingFlags.NonPublic | BindingFlags.Instance);
                    foreach (string name in names)
                    {
                        MethodBuilder getter = builder.DefineMethod("get_" + name,
                            MethodAttributes.Public | MethodAttributes.SpecialName | MethodAttributes.HideBySig, typeof(object), Type.EmptyTypes);
                        ILGenerator il = getter.GetILGenerator();
                        il.Emit(OpCodes.Ldarg_0);
                        il.Emit(OpCodes.Ldstr, name);
                        il.Emit(OpCodes.Callvirt, member);
                        il.Emit(OpCodes.Ret);
                        builder.DefineProperty(name, PropertyAttributes.None, typeof(object), Type.EmptyTypes).SetGetMethod(getter);
                    }
                    type = builder.CreateType();
                    types.Add(key, type);
                }
            }
            return (T)Activator.CreateInstance(type);
        }
    }
}
