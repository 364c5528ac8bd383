/*
 * Redirects type lookups during binary deserialization. Any stored assembly name that starts with
 * the running assembly's simple name is resolved against the running assembly's full name.
 */
using System;
using System.Reflection;
using System.Runtime.Serialization;

namespace Datenmodell_EdmManager
{
    sealed internal class AssemblySafeSerialisationBinder : SerializationBinder
    {
        public override Type BindToType(
          string assemblyName, string typeName)
        {
            string curAssemblyName = Assembly.GetExecutingAssembly().FullName;
            string[] curAssemblyInfo = curAssemblyName.Split(',');
            string curAssemblyProductName = curAssemblyInfo[0];
            // The simple name is the text before the first comma of the full assembly name.
            if (assemblyName.StartsWith(curAssemblyProductName))
            {
                assemblyName = curAssemblyName;
            }
            return Type.GetType(string.Format(
              "{0}, {1}", typeName, assemblyName));
        }
    } // class
} // namespace
