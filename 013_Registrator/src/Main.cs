/*
 * Loads a .NET assembly from a file path and registers or unregisters its COM-visible types
 * through RegistrationServices, returning that call's result.
 */
using System.Reflection;
using System.Runtime.InteropServices;

namespace Registrator {
   public class Main {
      public static bool registerDll(string fullDllFileName) {
         RegistrationServices loReag = new RegistrationServices();
         Assembly loAssembly = Assembly.LoadFrom(fullDllFileName);
         // SetCodeBase writes the file's path into the registry so COM can find the assembly
         // without it being in the global assembly cache.
         return loReag.RegisterAssembly(loAssembly, AssemblyRegistrationFlags.SetCodeBase);
      }
      public static bool unRegisterDll(string fullDllFileName) {
         RegistrationServices loReag = new RegistrationServices();
         Assembly loAssembly = Assembly.LoadFrom(fullDllFileName);
         return loReag.UnregisterAssembly(loAssembly);
      }

   }
}
