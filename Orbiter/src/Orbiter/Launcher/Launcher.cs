/*
 * Loads an assembly with the running assembly's own file name from a DotNET subfolder beside it,
 * creates the first type in it that can be assigned to VesselModule, initialises it with
 * Module1.dllHandle, and exposes that instance through a read-only property.
 */
using System;
using System.Reflection;
using System.IO;
using Orbiter.Interfaces;

namespace Orbiter.Launcher
{
    public class Launcher
    {
        private VesselModule vesselModule;
        public Launcher()
        {
            Assembly launcherAssembly = Assembly.GetExecutingAssembly();
            string filename = Path.GetFileName(launcherAssembly.Location);
            string root = Path.GetDirectoryName(launcherAssembly.Location);
            AppDomain domain = AppDomain.CreateDomain(launcherAssembly.Location);
            AppDomain.Unload(domain);
            // For an assembly run from root\X.dll, this loads root\DotNET\X.dll.
            Assembly addOnAssembly = Assembly.LoadFrom(Path.Combine(root, "DotNET", filename));
            // an initialised instance of the VesselModule
            Type interfaceType = typeof(VesselModule);
            if (addOnAssembly != null)
            {
                Type[] types = addOnAssembly.GetTypes();
                for (int t = 0; t < types.Length; t++)
                {
                    Type type = types[t];
                    // The loop stops at the first match in GetTypes order, so any later matching
                    // types are never created.
                    if (interfaceType.IsAssignableFrom(type))
                    {
                        vesselModule = (VesselModule)addOnAssembly.CreateInstance(type.FullName);
                        break;
                    }
                }
            }
            // If no type matched, vesselModule is still null at this point.
            vesselModule.InitModule(Module1.dllHandle);

        }

        public virtual VesselModule VesselModule
        {
            get
            {
                return vesselModule;
            }
        }
    }
}
