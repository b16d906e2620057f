/*
 * Finds and hands out the implementations of factory interfaces. The static constructor gathers
 * the types marked [Factory] from the assembly that defines IType. It then loads each
 * JALBERIO.FX.*.dll in the plug-in folder and records, for each factory interface, the assembly
 * and full name of the first type found that implements it. GetFactory<T> creates that type on
 * first request through its parameterless constructor and caches it, so every caller gets the same
 * factory object.
 */
using System;
using System.Collections.Generic;
using System.Reflection;
using System.IO;
using JALBERIO.Utilities.Attributes;


namespace JALBERIO.FX.Common
{
    public class FactoryRepository
    {
        /// <summary>
        /// Pairs an assembly with the namespace-qualified type name needed to create the
        /// implementation later.
        /// </summary>
        private class FactoryCouple
        {
            public Assembly Assembly;
            public string Type;
        }

        /// <summary>
        /// Runs once per AppDomain: builds a map from each [Factory] interface to the first type
        /// implementing it in a matching JALBERIO.FX.*.dll.
        /// </summary>
        static FactoryRepository()
        {
            m_CandidateTypes = new Dictionary<Type, FactoryCouple>();
            m_CreatedInstances = new Dictionary<Type, object>();

            string[] files = null;
            // The per-user JALBERIO_FRAMEWORK variable, if set, overrides this assembly's own
            // folder as the plug-in directory.
            string assemblyPath = Environment.GetEnvironmentVariable("JALBERIO_FRAMEWORK", EnvironmentVariableTarget.User);
            if (string.IsNullOrEmpty(assemblyPath))
            {
                assemblyPath = Assembly.GetExecutingAssembly().Location;
                files = Directory.GetFiles(Path.GetDirectoryName(assemblyPath), "JALBERIO.FX.*.dll");
            }
            else
            {
                files = Directory.GetFiles(assemblyPath, "JALBERIO.FX.*.dll");
            }
            // Factory interfaces are gathered before any plug-in is loaded, so each plug-in type
            // can be tested against the whole set.
            List<Type> typesWithAttribute = SearchTypesWithAttribute(typeof(FactoryAttribute));
            int c = files.Length;
            for (int i = 0; i < c; i++)
            {
                string filename = files[i];
                // LoadFile sits outside the try, so a file that cannot be loaded aborts the static
                // constructor. After that, any use of the class throws
                // TypeInitializationException.
                Assembly classlib = Assembly.LoadFile(filename);
                try
                {
                    // If GetTypes throws ReflectionTypeLoadException, the catch below swallows it
                    // and that assembly contributes no candidates at all.
                    Type[] types = classlib.GetTypes();
                    int s = types.Length;
                    for (int j = 0; j < s; j++)
                    {
                        Type type = types[j];
                        int w = typesWithAttribute.Count;
                        for (int k = 0; k < w; k++)
                        {
                            Type atType = typesWithAttribute[k];
                            // GetInterface looks the interface up by simple name. Comparing the
                            // result with atType ensures it is this very factory interface and not
                            // another one with the same name.
                            if (type.GetInterface(atType.Name) == atType)
                            {
                                FactoryCouple couple = new FactoryCouple();
                                couple.Assembly = classlib;
                                couple.Type = type.Namespace + "." + type.Name;
                                // The first match wins: later files or types implementing an
                                // already mapped interface are ignored, so the order returned by
                                // Directory.GetFiles decides between duplicates.
                                if (!m_CandidateTypes.ContainsKey(atType))
                                    m_CandidateTypes.Add(atType, couple);
                            }
                        }
                    }
                }
                catch (System.Reflection.ReflectionTypeLoadException e)
                {
                    string s = e.Message;
                }
            }
        }

        /// <summary>
        /// Scans only the assembly containing IType and returns the types that carry the given
        /// attribute directly, not through inheritance.
        /// </summary>
        private static List<Type> SearchTypesWithAttribute(Type attribute)
        {
            Assembly classlib = Assembly.GetAssembly(typeof(JALBERIO.Common.Types.IType));
            List<Type> typesWithAttribute = new List<Type>();
            Type[] types = classlib.GetTypes();
            int c = types.Length;
            for (int i = 0; i < c; i++)
            {
                Type type = types[i];
                object[] atts = type.GetCustomAttributes(attribute, false);
                if (atts.Length > 0)
                {
                    typesWithAttribute.Add(type);
                }
            }
            return typesWithAttribute;
        }

        private static Dictionary<Type, FactoryCouple> m_CandidateTypes;
        private static Dictionary<Type, object> m_CreatedInstances;

        /// <summary>
        /// T must itself carry [Factory], or TargetException is thrown. A marked interface with no
        /// recorded implementation also throws TargetException.
        /// </summary>
        public static T GetFactory<T>()
        {
            object oInstance = null;
            Type typeParameterType = typeof(T);
            object[] atts = typeParameterType.GetCustomAttributes(typeof(FactoryAttribute), false);
            if (atts.Length > 0)
            {
                m_CreatedInstances.TryGetValue(typeParameterType, out oInstance);
                if (oInstance == null)
                {
                    FactoryCouple couple = null;
                    m_CandidateTypes.TryGetValue(typeParameterType, out couple);
                    if (couple != null)
                    {
                        oInstance = couple.Assembly.CreateInstance(couple.Type);
                        // Caching here means later calls for the same T return this instance
                        // without creating another.
                        m_CreatedInstances.Add(typeParameterType, oInstance);
                    }
                    else
                    {
                        throw new TargetException("The factory " + typeParameterType.Name + " does not have an implemention.");
                    }
                }

            }
            else
            {
                throw new TargetException("The typeparam did not have the custom Attribute [Factory].");
            }
            return (T)oInstance;
        }
    }
}
