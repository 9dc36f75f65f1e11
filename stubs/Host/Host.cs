// Stand-in for the host simulator: it loads one add-on module from Modules/, calls its entry points,
// makes one vessel, sends it each callback once as a session would, asks its lift coefficient and
// prints what reached the vessel and the vessel's state. No simulation runs.
using System;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.InteropServices;
using Orbiter.Interfaces;

public static unsafe class Host
{
    /// <summary>
    /// The 28 callbacks in the order a session sends them: set-up first, save and teardown last.
    /// </summary>
    public static readonly (Vessel2Callback Callback, Action<Vessel2> Send)[] Session =
    {
        (Vessel2Callback.SetClassCaps, v => v.SetClassCaps(IntPtr.Zero)),
        (Vessel2Callback.LoadStateEx, v => v.LoadStateEx(IntPtr.Zero, IntPtr.Zero)),
        (Vessel2Callback.SetStateEx, v => v.SetStateEx(new VesselStatus2())),
        (Vessel2Callback.PostCreation, v => v.PostCreation()),
        (Vessel2Callback.VisualCreated, v => v.VisualCreated(IntPtr.Zero, 1)),
        (Vessel2Callback.FocusChanged, v => v.FocusChanged(true, IntPtr.Zero, IntPtr.Zero)),
        (Vessel2Callback.LoadGenericCockpit, v => v.LoadGenericCockpit()),
        (Vessel2Callback.LoadPanel, v => v.LoadPanel(0)),
        (Vessel2Callback.LoadVC, v => v.LoadVC(0)),
        (Vessel2Callback.PreStep, v => v.PreStep(0, 0.02, 51544.5)),
        (Vessel2Callback.PostStep, v => v.PostStep(0.02, 0.02, 51544.5)),
        (Vessel2Callback.Animate, v => v.Animate(0.02)),
        (Vessel2Callback.PlaybackEvent, v => v.PlaybackEvent(0.02, 0, "ENGINE", "MAIN")),
        (Vessel2Callback.DrawHUD, v => v.DrawHUD(1, new HudPaintSpecification(), IntPtr.Zero)),
        (Vessel2Callback.RCSMode, v => v.RCSMode(1)),
        (Vessel2Callback.ADCtrlMode, v => v.ADCtrlMode(1)),
        (Vessel2Callback.HUDMode, v => v.HUDMode(1)),
        (Vessel2Callback.MFDMode, v => v.MFDMode(0, 1)),
        (Vessel2Callback.NavMode, v => v.NavMode(1, true)),
        (Vessel2Callback.DockEvent, v => v.DockEvent(0, IntPtr.Zero)),
        (Vessel2Callback.ConsumeDirectKey, v => v.ConsumeDirectKey(IntPtr.Zero)),
        (Vessel2Callback.ConsumeBufferedKey, v => v.ConsumeBufferedKey(0x1E, true, IntPtr.Zero)),
        (Vessel2Callback.PanelMouseEvent, v => v.PanelMouseEvent(0, 1, 10, 10)),
        (Vessel2Callback.PanelRedrawEvent, v => v.PanelRedrawEvent(0, 1, IntPtr.Zero)),
        (Vessel2Callback.VCMouseEvent, v => v.VCMouseEvent(0, 1, new Vector3(0, 0, 1))),
        (Vessel2Callback.VCRedrawEvent, v => v.VCRedrawEvent(0, 1, IntPtr.Zero)),
        (Vessel2Callback.SaveState, v => v.SaveState(IntPtr.Zero)),
        (Vessel2Callback.VisualDestroyed, v => v.VisualDestroyed(IntPtr.Zero, 0)),
    };

    public static int Main(string[] args)
    {
        Assembly module = Load(args[0]);
        // The module handle passed on is a GCHandle to the loaded managed assembly, whereas the
        // simulator passes InitModule the Windows module instance handle of the add-on.
        IntPtr hDLL = GCHandle.ToIntPtr(GCHandle.Alloc(module));
        Call(module, "InitModule", hDLL);
        IntPtr hVessel = CreateVessel(args[0] + "-1", args[0]);
        IntPtr vessel = (IntPtr)Call(module, "ovcInit", hVessel, 1);
        foreach (var step in Session)
            Console.WriteLine("{0,-20} {1}", step.Callback, Send(vessel, step) ? "reached the vessel" : "host default");
        foreach (double degrees in new double[] { -20, 0, 5, 15, 25 })
            Console.WriteLine("lift coefficient at {0,3} degrees: {1:0.000}", degrees, LiftCoefficient(vessel, degrees * Math.PI / 180));
        Vessel v = Managed(vessel).This;
        Console.WriteLine("name {0}, class {1}, size {2} m", v.Name, v.ClassName, v.Size);
        Console.WriteLine("empty mass {0} kg, mass {1} kg, {2} propellant resource(s), fuel {3} of {4} kg", v.EmptyMass, v.Mass, v.PropellantCount, v.FuelMass, v.MaxFuelMass);
        Console.WriteLine("meshes: {0}", string.Join(", ", Module1.Host(hVessel).Meshes.Select(m => m.Name ?? m.Handle.ToString())));
        Call(module, "ovcExit", vessel);
        Call(module, "ExitModule", hDLL);
        Console.WriteLine("ovcExit and ExitModule done");
        return 0;
    }

    /// <summary>
    /// Loads Modules/name.dll beside the host.
    /// </summary>
    public static Assembly Load(string name) => Assembly.LoadFrom(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Modules", name + ".dll"));
    public static object Call(Assembly module, string entryPoint, params object[] args) => module.GetType("Module1").GetMethod(entryPoint).Invoke(null, args);
    public static IntPtr CreateVessel(string name, string className) => Module1.CreateVessel(name, className);
    public static Vessel2 Managed(IntPtr vessel) => Module1.Managed((Orbiter.Vessel2*)vessel);
    public static double LiftCoefficient(IntPtr vessel, double angleOfAttack) => Module1.LiftCoefficient((Orbiter.Vessel2*)vessel, angleOfAttack);

    /// <summary>
    /// Sends one callback through the native Vessel2: true when it reached the vessel, false when
    /// the host's default ran.
    /// </summary>
    public static bool Send(IntPtr vessel, (Vessel2Callback Callback, Action<Vessel2> Send) step)
    {
        Orbiter.Vessel2* native = (Orbiter.Vessel2*)vessel;
        step.Send(Module1.Receiver(native, step.Callback));
        return (Module1.Host(native->vessel.hObj).DefaultsRan & step.Callback) == 0;
    }
}
