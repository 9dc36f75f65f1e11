using System;

/// <summary>
/// The module DLL's entry points, which the host calls by name; each vessel call is handed on to
/// the launcher's VesselModule.
/// </summary>
public static class Module1
{
    public static IntPtr dllHandle;
    private static Orbiter.Launcher.Launcher launcher;

    public static void InitModule(IntPtr hDLL) {
        dllHandle = hDLL;
        launcher = new Orbiter.Launcher.Launcher();
    }
    public static IntPtr ovcInit(IntPtr hVessel, int flightModel) {
        return launcher.VesselModule.InitVessel(hVessel, flightModel);
    }
    public static void ovcExit(IntPtr vessel) {
        launcher.VesselModule.ExitVessel(vessel);
    }
    public static void ExitModule(IntPtr hDLL) {
        launcher.VesselModule.ExitModule(hDLL);
    }
}
