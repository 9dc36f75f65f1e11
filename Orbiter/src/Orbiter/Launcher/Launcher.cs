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
            Assembly asl = null;
            Assembly ext;
            string filename=null;
            string root=null;
            ext = Assembly.GetExecutingAssembly();
            filename = Path.GetFileName(ext.Location);
            root = Path.GetDirectoryName(ext.Location);
            AppDomain domain=AppDomain.CreateDomain(ext.Location);
            AppDomain.Unload(domain);
            asl = Assembly.LoadFrom(Path.Combine(Path.Combine(root, "DotNET"), filename));
            // an initialised instance of the VesselModule
            Type[] types=null;
            int t;
            Type interfaceType = typeof(VesselModule);
            if (asl != null)
            {
                types = asl.GetTypes();
                for (t = 0; t < types.Length; t++)
                {
                    Type type = types[t];
                    if (interfaceType.IsAssignableFrom(type))
                    {
                        vesselModule = (VesselModule)asl.CreateInstance(type.FullName);
                        break;
                    }
                }
            }
            IntPtr handle = Module1.dllHandle;
            vesselModule.InitModule(handle);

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
