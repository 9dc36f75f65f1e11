// Stand-in for the host simulator's native side: its C++ vessel API, its default vessel callbacks,
// its oapi* calls and the copy helpers, compiled into Orbiter.Wrapper as the mixed-mode build was.
// It keeps plain state per vessel and for the host; there is no renderer and no physics beyond
// the induced and wave drag formulas.
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using Orbiter;
using Callback = Orbiter.Interfaces.Vessel2Callback;
using LiftCoefficientDelegate = Orbiter.Interfaces.LiftCoefficientDelegate;

/// <summary>
/// A host vessel object: what the vessel API sets on it is kept here and read back.
/// </summary>
internal class HostVessel
{
    public IntPtr Name, ClassName, Atmosphere, DefaultPropellant;
    public int FlightModel;
    public Callback DefaultsRan;
    public Dictionary<string, double> Values = new Dictionary<string, double>();
    public Dictionary<IntPtr, double> ThrusterLevels = new Dictionary<IntPtr, double>();
    public Dictionary<uint, ushort> MeshVisibility = new Dictionary<uint, ushort>();
    public List<IntPtr> Propellants = new List<IntPtr>(), Streams = new List<IntPtr>(), Beacons = new List<IntPtr>();
    public List<(string Name, IntPtr Handle, VECTOR3 Offset)> Meshes = new List<(string, IntPtr, VECTOR3)>();
    public List<(IntPtr Thruster, double LengthScale, double WidthScale, double LengthOffset, IntPtr Texture)> Exhausts =
        new List<(IntPtr, double, double, double, IntPtr)>();
    public List<(double State, List<IntPtr> Components)> Animations = new List<(double, List<IntPtr>)>();
}

internal static unsafe class Module1
{
    public static bool ExtendedMasses = true, Pause;
    /// <summary>
    /// These change only when set directly; in the simulator, simulation and system time advance
    /// with each frame.
    /// </summary>
    public static double SimTime, SimStep, SysTime, SysStep, SimMJD, SysMJD, FrameRate, TimeAcceleration = 1;
    static readonly Dictionary<IntPtr, IntPtr> planets = new Dictionary<IntPtr, IntPtr>();
    static readonly Dictionary<string, IntPtr> meshes = new Dictionary<string, IntPtr>(), textures = new Dictionary<string, IntPtr>();

    #region The host's own objects
    public static IntPtr CreateVessel(string name, string className)
    {
        HostVessel v = new HostVessel { Name = Marshal.StringToHGlobalAnsi(name), ClassName = Marshal.StringToHGlobalAnsi(className) };
        return GCHandle.ToIntPtr(GCHandle.Alloc(v));
    }
    public static HostVessel Host(IntPtr hVessel) => (HostVessel)GCHandle.FromIntPtr(hVessel).Target;
    public static IntPtr CreatePlanet(ATMCONST constants)
    {
        ATMCONST* atm = (ATMCONST*)Marshal.AllocHGlobal(sizeof(ATMCONST));
        *atm = constants;
        IntPtr body = new IntPtr(planets.Count + 1);
        planets[body] = (IntPtr)atm;
        return body;
    }
    #endregion

    #region The native Vessel2 that the host holds for a managed vessel
    public static Vessel2* NewVessel2(void* hVessel, int flightModel, Orbiter.Interfaces.Vessel2 managed)
    {
        Vessel2* v2 = (Vessel2*)Marshal.AllocHGlobal(sizeof(Vessel2));
        v2->vessel.hObj = (IntPtr)hVessel;
        v2->callbacks = managed.CallbackSetting;
        v2->managed = GCHandle.ToIntPtr(GCHandle.Alloc(managed));
        v2->lift = IntPtr.Zero;
        Host((IntPtr)hVessel).FlightModel = flightModel;
        return v2;
    }
    public static void DeleteVessel2(Vessel2* v2)
    {
        GCHandle.FromIntPtr(v2->managed).Free();
        Marshal.FreeHGlobal((IntPtr)v2);
    }
    public static Orbiter.Interfaces.Vessel2 Managed(Vessel2* v2) => (Orbiter.Interfaces.Vessel2)GCHandle.FromIntPtr(v2->managed).Target;
    /// <summary>
    /// Where the host sends a callback: to the managed vessel when it requested it, else to the
    /// host's default, which the vessel holds as Base.
    /// </summary>
    public static Orbiter.Interfaces.Vessel2 Receiver(Vessel2* v2, Callback callback) => (v2->callbacks & callback) != 0 ? Managed(v2) : Managed(v2).Base;
    public static Callback CallbackSetting(Vessel2* v2) => v2->callbacks;
    public static void SetLiftCoefficient(Vessel2* v2, LiftCoefficientDelegate lift) => v2->lift = Marshal.GetFunctionPointerForDelegate(lift);
    public static double LiftCoefficient(Vessel2* v2, double angleOfAttack) => Marshal.GetDelegateForFunctionPointer<LiftCoefficientDelegate>(v2->lift)(angleOfAttack);
    #endregion

    #region The host's default callbacks: each records that it ran
    static bool Ran(Vessel2* v2, Callback callback) { Host(v2->vessel.hObj).DefaultsRan |= callback; return false; }
    public static void re(Vessel2* v2, IntPtr cfg) => Ran(v2, Callback.SetClassCaps);
    public static void rf(Vessel2* v2, IntPtr scn) => Ran(v2, Callback.SaveState);
    public static void rg(Vessel2* v2, IntPtr scn, IntPtr status) => Ran(v2, Callback.LoadStateEx);
    public static void rh(Vessel2* v2, Orbiter.Interfaces.VesselStatus2 status) => Ran(v2, Callback.SetStateEx);
    public static void ri(Vessel2* v2) => Ran(v2, Callback.PostCreation);
    public static void rj(Vessel2* v2, bool getFocus, IntPtr newVessel, IntPtr oldVessel) => Ran(v2, Callback.FocusChanged);
    public static void rk(Vessel2* v2, double simt, double simdt, double mjd) => Ran(v2, Callback.PreStep);
    public static void rl(Vessel2* v2, double simt, double simdt, double mjd) => Ran(v2, Callback.PostStep);
    public static bool rm(Vessel2* v2, double simt, double event_t, string event_type, string event_name) => Ran(v2, Callback.PlaybackEvent);
    public static void rn(Vessel2* v2, IntPtr vis, int refCount) => Ran(v2, Callback.VisualCreated);
    public static void ro(Vessel2* v2, IntPtr vis, int refCount) => Ran(v2, Callback.VisualDestroyed);
    public static void rp(Vessel2* v2, int mode, Orbiter.Interfaces.HudPaintSpecification hps, IntPtr hDC) => Ran(v2, Callback.DrawHUD);
    public static void rq(Vessel2* v2, int mode) => Ran(v2, Callback.RCSMode);
    public static void rr(Vessel2* v2, int mode) => Ran(v2, Callback.ADCtrlMode);
    public static void rs(Vessel2* v2, int mode) => Ran(v2, Callback.HUDMode);
    public static void rt(Vessel2* v2, int mfd, int mode) => Ran(v2, Callback.MFDMode);
    public static void ru(Vessel2* v2, int mode, bool active) => Ran(v2, Callback.NavMode);
    public static void rv(Vessel2* v2, int dock, IntPtr mate) => Ran(v2, Callback.DockEvent);
    public static void rw(Vessel2* v2, double simt) => Ran(v2, Callback.Animate);
    public static int rx(Vessel2* v2, IntPtr keyState) { Ran(v2, Callback.ConsumeDirectKey); return 0; }
    public static int ry(Vessel2* v2, int key, bool down, IntPtr keyState) { Ran(v2, Callback.ConsumeBufferedKey); return 0; }
    public static bool rz(Vessel2* v2) => Ran(v2, Callback.LoadGenericCockpit);
    public static bool sa(Vessel2* v2, int id) => Ran(v2, Callback.LoadPanel);
    public static bool sb(Vessel2* v2, int id, int mouseEvent, int mx, int my) => Ran(v2, Callback.PanelMouseEvent);
    public static bool sc(Vessel2* v2, int id, int mouseEvent, IntPtr surf) => Ran(v2, Callback.PanelRedrawEvent);
    public static bool sd(Vessel2* v2, int id) => Ran(v2, Callback.LoadVC);
    public static bool se(Vessel2* v2, int id, int mouseEvent, Orbiter.Interfaces.Vector3 p) => Ran(v2, Callback.VCMouseEvent);
    public static bool sf(Vessel2* v2, int id, int mouseEvent, IntPtr surf) => Ran(v2, Callback.VCRedrawEvent);
    #endregion

    #region The vessel API
    static HostVessel S(VESSEL* v) => Host(v->hObj);
    static double Get(VESSEL* v, string key) { S(v).Values.TryGetValue(key, out double x); return x; }
    static void Set(VESSEL* v, string key, double x) => S(v).Values[key] = x;

    public static void* vd(VESSEL* v) => v->hObj.ToPointer();
    public static sbyte* ve(VESSEL* v) => (sbyte*)S(v).Name;
    public static sbyte* vf(VESSEL* v) => (sbyte*)S(v).ClassName;
    public static int vg(VESSEL* v) => S(v).FlightModel;
    public static int vh(VESSEL* v) => (int)Get(v, "damageModel");
    public static bool vi(VESSEL* v) => Get(v, "focus") != 0;
    public static void vj(VESSEL* v, bool x) => Set(v, "focus", x ? 1 : 0);
    public static double vk(VESSEL* v) => Get(v, "size");
    public static void vl(VESSEL* v, double x) => Set(v, "size", x);
    public static void vm(VESSEL* v, double vislimit, double spotlimit) { Set(v, "vislimit", vislimit); Set(v, "spotlimit", spotlimit); }
    public static double vn(VESSEL* v) => Get(v, "clipRadius");
    public static void vp(VESSEL* v, double x) => Set(v, "clipRadius", x);
    public static double vq(VESSEL* v) => Get(v, "emptyMass");
    public static void vr(VESSEL* v, double x) => Set(v, "emptyMass", x);
    public static double wb(VESSEL* v) => vq(v) + xr(v);
    public static double yf(VESSEL* v) => Get(v, "isp");
    public static void wp(VESSEL* v, double zp, double zn, double x, double y) { Set(v, "cwZPositive", zp); Set(v, "cwZNegative", zn); Set(v, "cwX", x); Set(v, "cwY", y); }
    public static double wq(VESSEL* v) => Get(v, "wingAspect");
    public static void wr(VESSEL* v, double x) => Set(v, "wingAspect", x);
    public static double ws(VESSEL* v) => Get(v, "wingEffectiveness");
    public static void wt(VESSEL* v, double x) => Set(v, "wingEffectiveness", x);
    public static double ww(VESSEL* v) => Get(v, "pitchMomentScale");
    public static void wx(VESSEL* v, double x) => Set(v, "pitchMomentScale", x);
    public static double yz(VESSEL* v) => Get(v, "bankMomentScale");
    public static void za(VESSEL* v, double x) => Set(v, "bankMomentScale", x);
    public static double wy(VESSEL* v) => Get(v, "trimScale");
    public static void wz(VESSEL* v, double x) => Set(v, "trimScale", x);
    public static double xc(VESSEL* v) => Get(v, "drag");
    public static double xb(VESSEL* v) => Get(v, "lift");
    public static void* wc(VESSEL* v) => S(v).Atmosphere.ToPointer();
    public static double wd(VESSEL* v) => Get(v, "atmTemperature");
    public static double we(VESSEL* v) => Get(v, "atmDensity");
    public static double wf(VESSEL* v) => Get(v, "atmPressure");
    public static double wg(VESSEL* v) => Get(v, "dynPressure");
    public static double wh(VESSEL* v) => Get(v, "machNumber");
    public static double vz(VESSEL* v) => Get(v, "gravityGradientDamping");
    public static bool wa(VESSEL* v, double x)
    {
        if (!ExtendedMasses) return false;
        Set(v, "gravityGradientDamping", x);
        return true;
    }

    public static uint AddMesh(VESSEL* v, sbyte* name, VECTOR3* ofs) => AddMesh(v, new string(name), IntPtr.Zero, ofs);
    public static uint AddMesh(VESSEL* v, void* mesh, VECTOR3* ofs) => AddMesh(v, null, (IntPtr)mesh, ofs);
    static uint AddMesh(VESSEL* v, string name, IntPtr mesh, VECTOR3* ofs)
    {
        S(v).Meshes.Add((name, mesh, *ofs));
        return (uint)S(v).Meshes.Count - 1;
    }
    public static void yo(VESSEL* v, uint mesh, ushort mode) => S(v).MeshVisibility[mesh] = mode;

    /// <summary>
    /// A negative mass fills the resource to maxmass.
    /// </summary>
    public static void* xi(VESSEL* v, double maxmass, double mass, double efficiency)
    {
        PROPELLANT* p = (PROPELLANT*)Marshal.AllocHGlobal(sizeof(PROPELLANT));
        *p = new PROPELLANT { maxmass = maxmass, mass = mass < 0 ? maxmass : mass, efficiency = efficiency };
        S(v).Propellants.Add((IntPtr)p);
        return p;
    }
    public static void xk(VESSEL* v)
    {
        foreach (IntPtr p in S(v).Propellants) Marshal.FreeHGlobal(p);
        S(v).Propellants.Clear();
        S(v).DefaultPropellant = IntPtr.Zero;
    }
    public static void* xm(VESSEL* v, uint index) => index < S(v).Propellants.Count ? S(v).Propellants[(int)index].ToPointer() : null;
    public static void xw(VESSEL* v, void* p) => S(v).DefaultPropellant = (IntPtr)p;
    public static double xn(VESSEL* v, void* p) => ((PROPELLANT*)p)->maxmass;
    public static void xo(VESSEL* v, void* p, double x) => ((PROPELLANT*)p)->maxmass = x;
    public static double xp(VESSEL* v, void* p) => ((PROPELLANT*)p)->mass;
    public static void xq(VESSEL* v, void* p, double x) => ((PROPELLANT*)p)->mass = x;
    public static double xs(VESSEL* v, void* p) => ((PROPELLANT*)p)->efficiency;
    public static void xt(VESSEL* v, void* p, double x) => ((PROPELLANT*)p)->efficiency = x;
    /// <summary>
    /// No stub call writes a propellant's flowrate, so flow rates here stay 0, while in the
    /// simulator they follow thruster use.
    /// </summary>
    public static double xu(VESSEL* v, void* p) => ((PROPELLANT*)p)->flowrate;
    public static uint xl(VESSEL* v) => (uint)S(v).Propellants.Count;
    public static double xr(VESSEL* v)
    {
        double mass = 0;
        foreach (IntPtr p in S(v).Propellants) mass += ((PROPELLANT*)p)->mass;
        return mass;
    }
    public static double xv(VESSEL* v)
    {
        double rate = 0;
        foreach (IntPtr p in S(v).Propellants) rate += ((PROPELLANT*)p)->flowrate;
        return rate;
    }
    // The fuel calls read and write the default resource; with none set there is no fuel.
    static PROPELLANT* Fuel(VESSEL* v) => (PROPELLANT*)S(v).DefaultPropellant;
    public static double xz(VESSEL* v) => Fuel(v) == null ? 0 : Fuel(v)->mass;
    public static void ya(VESSEL* v, double x) { if (Fuel(v) != null) Fuel(v)->mass = x; }
    public static double xx(VESSEL* v) => Fuel(v) == null ? 0 : Fuel(v)->maxmass;
    public static void xy(VESSEL* v, double x) { if (Fuel(v) != null) Fuel(v)->maxmass = x; }
    public static double yb(VESSEL* v) => Fuel(v) == null ? 0 : Fuel(v)->flowrate;

    public static double yd(VESSEL* v, void* thruster) { S(v).ThrusterLevels.TryGetValue((IntPtr)thruster, out double level); return level; }
    public static void ye(VESSEL* v, void* thruster, double level) => S(v).ThrusterLevels[(IntPtr)thruster] = level;
    public static uint yt(VESSEL* v, void* thruster, double lscale, double wscale, double lofs, void* tex)
    {
        S(v).Exhausts.Add(((IntPtr)thruster, lscale, wscale, lofs, (IntPtr)tex));
        return (uint)S(v).Exhausts.Count - 1;
    }
    public static uint yt(VESSEL* v, void* thruster, double lscale, double wscale, void* tex) => yt(v, thruster, lscale, wscale, 0, tex);
    public static void* yu(VESSEL* v, void* thruster, PARTICLESTREAMSPEC* pss)
    {
        PSTREAM* ps = (PSTREAM*)Marshal.AllocHGlobal(sizeof(PSTREAM));
        *ps = new PSTREAM { thruster = thruster, spec = pss };
        S(v).Streams.Add((IntPtr)ps);
        return ps;
    }

    public static uint yp(VESSEL* v, double initialState)
    {
        S(v).Animations.Add((initialState, new List<IntPtr>()));
        return (uint)S(v).Animations.Count - 1;
    }
    public static void* yq(VESSEL* v, uint animation, double state0, double state1, MGROUP_TRANSFORM* trans, void* parent)
    {
        ANIMATIONCOMP* c = (ANIMATIONCOMP*)Marshal.AllocHGlobal(sizeof(ANIMATIONCOMP));
        *c = new ANIMATIONCOMP { state0 = state0, state1 = state1, trans = trans, parent = parent };
        S(v).Animations[(int)animation].Components.Add((IntPtr)c);
        return c;
    }

    public static void vu(VESSEL* v, double longitudinal, double latitudinal) { Set(v, "frictionLongitudinal", longitudinal); Set(v, "frictionLatitudinal", latitudinal); }
    public static void yv(VESSEL* v, double x) => Set(v, "maxWheelbrakeForce", x);
    /// <summary>
    /// which: 0 both wheels, 1 left, 2 right.
    /// </summary>
    public static void yw(VESSEL* v, double level, int which, bool permanent)
    {
        if (which != 2) Set(v, "wheelbrake1", level);
        if (which != 1) Set(v, "wheelbrake2", level);
    }
    public static double yx(VESSEL* v, int which) => which == 0 ? (Get(v, "wheelbrake1") + Get(v, "wheelbrake2")) / 2 : Get(v, "wheelbrake" + which);
    public static void yj(VESSEL* v, uint navRadios) => Set(v, "navRadios", navRadios);
    public static void yk(VESSEL* v, bool enabled) => Set(v, "transponder", enabled ? 1 : 0);
    public static void yi(VESSEL* v, int mode) => Set(v, "attitudeMode", mode);
    public static void yy(VESSEL* v, BEACONLIGHTSPEC* beacon) => S(v).Beacons.Add((IntPtr)beacon);
    #endregion

    #region oapi
    public static ATMCONST* oapiGetPlanetAtmConstants(void* body) => planets.TryGetValue((IntPtr)body, out IntPtr atm) ? (ATMCONST*)atm : null;
    public static double oapiGetInducedDrag(double cl, double aspectRatio, double efficiency) => cl * cl / (Math.PI * aspectRatio * efficiency);
    /// <summary>
    /// None below mach1, rising linearly to the maximum at mach2, flat to mach3, then falling
    /// as 1/sqrt(M^2-1).
    /// </summary>
    public static double oapiGetWaveDrag(double m, double m1, double m2, double m3, double cmax) =>
        m < m1 ? 0 : m < m2 ? cmax * (m - m1) / (m2 - m1) : m < m3 ? cmax : cmax * Math.Sqrt((m3 * m3 - 1) / (m * m - 1));
    public static void oapiParticleSetLevelRef(void* ps, double* level) => ((PSTREAM*)ps)->level = level;
    /// <summary>
    /// A global mesh is loaded once a name; its handle holds a copy of the name.
    /// </summary>
    public static void* oapiLoadMeshGlobal(sbyte* name)
    {
        string key = new string(name);
        if (!meshes.TryGetValue(key, out IntPtr mesh)) meshes[key] = mesh = Marshal.StringToHGlobalAnsi(key);
        return mesh.ToPointer();
    }
    public static void* oapiCreateTextureSurface(int width, int height)
    {
        SURFACE* s = (SURFACE*)Marshal.AllocHGlobal(sizeof(SURFACE));
        *s = new SURFACE { width = width, height = height, pixels = (uint*)Marshal.AllocHGlobal(width * height * sizeof(uint)) };
        for (int i = 0; i < width * height; i++) s->pixels[i] = 0;
        return s;
    }
    /// <summary>
    /// No mesh file is read, so a mesh's texture is an empty surface made when first asked for.
    /// </summary>
    public static void* oapiGetTextureHandle(void* mesh, uint index)
    {
        string key = (long)mesh + "/" + index;
        if (!textures.TryGetValue(key, out IntPtr tex)) textures[key] = tex = (IntPtr)oapiCreateTextureSurface(0, 0);
        return tex.ToPointer();
    }
    /// <summary>
    /// Copies a rectangle of pixels; with a colour key other than uint.MaxValue, source pixels of
    /// that colour are left out.
    /// </summary>
    public static void oapiBlt(void* target, void* source, int tx, int ty, int sx, int sy, int w, int h, uint ck)
    {
        SURFACE* t = (SURFACE*)target, s = (SURFACE*)source;
        for (int y = 0; y < h; y++)
            for (int x = 0; x < w; x++)
            {
                uint pixel = s->pixels[(sy + y) * s->width + sx + x];
                if (ck == uint.MaxValue || pixel != ck) t->pixels[(ty + y) * t->width + tx + x] = pixel;
            }
    }
    public static double oapiGetSimTime() => SimTime;
    public static double oapiGetSimStep() => SimStep;
    public static double oapiGetSysTime() => SysTime;
    public static double oapiGetSysStep() => SysStep;
    public static double oapiGetSimMJD() => SimMJD;
    public static double oapiGetSysMJD() => SysMJD;
    public static double oapiGetFrameRate() => FrameRate;
    public static double oapiGetTimeAcceleration() => TimeAcceleration;
    public static void oapiSetTimeAcceleration(double warp) => TimeAcceleration = warp;
    public static bool oapiGetPause() => Pause;
    public static void oapiSetPause(bool pause) => Pause = pause;
    #endregion

    #region Native memory and copy helpers
    public static void* @new(uint size) => Marshal.AllocHGlobal((int)size).ToPointer();
    public static void uy(NativeBufferRef* target, NativeBufferRef* source) => *target = *source;
    public static void ue(NativeHandleBase* target, NativeHandleBase* source) => *target = *source;
    #endregion
}
