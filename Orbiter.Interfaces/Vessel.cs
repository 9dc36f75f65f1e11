/*
 * Declares the contract between the host and a managed add-on. VesselModule carries module and
 * vessel lifetime, Vessel2 carries a vessel class's callbacks, and Vessel exposes the host vessel
 * those callbacks act on. InitVessel returns the native handle the host keeps. The wrapper's
 * Vessel.Init builds that handle, sets This and Base, and registers LiftCoefficient, so This is
 * usable from the first callback on that handle. CallbackSetting's bits decide which callbacks the
 * host sends to the managed object instead of its defaults, and ExitVessel must receive a handle
 * that InitVessel returned.
 */
using System;

namespace Orbiter.Interfaces
{
    /// <summary>
    /// What the host loads from an add-on: module and vessel lifetime.
    /// </summary>
    public interface VesselModule
    {
        void InitModule(IntPtr nativeDLL);
        void ExitModule(IntPtr nativeDLL);
        /// <summary>
        /// The returned pointer is what Module1.ovcInit hands back to the host and what ExitVessel
        /// later receives.
        /// </summary>
        IntPtr InitVessel(IntPtr vessel, int flightModel);
        /// <summary>
        /// The wrapper's Vessel.Exit treats the handle as its native Vessel2, calls DisposeThis on
        /// the managed vessel first and only then deletes the native object.
        /// </summary>
        void ExitVessel(IntPtr vessel);
    }

    /// <summary>
    /// One bit a callback, in the order of Vessel2's callbacks; a set bit sends that callback to
    /// the managed vessel instead of the host's default.
    /// </summary>
    [Flags]
    public enum Vessel2Callback
    {
        /// <summary>
        /// Bits 0 to 27 are used, so any combination fits in an int; for example SetClassCaps |
        /// PreStep is 1 + 64 = 65.
        /// </summary>
        SetClassCaps = 1, SaveState = 1 << 1, LoadStateEx = 1 << 2, SetStateEx = 1 << 3,
        PostCreation = 1 << 4, FocusChanged = 1 << 5, PreStep = 1 << 6, PostStep = 1 << 7,
        PlaybackEvent = 1 << 8, VisualCreated = 1 << 9, VisualDestroyed = 1 << 10, DrawHUD = 1 << 11,
        RCSMode = 1 << 12, ADCtrlMode = 1 << 13, HUDMode = 1 << 14, MFDMode = 1 << 15,
        NavMode = 1 << 16, DockEvent = 1 << 17, Animate = 1 << 18, ConsumeDirectKey = 1 << 19,
        ConsumeBufferedKey = 1 << 20, LoadGenericCockpit = 1 << 21, LoadPanel = 1 << 22, PanelMouseEvent = 1 << 23,
        PanelRedrawEvent = 1 << 24, LoadVC = 1 << 25, VCMouseEvent = 1 << 26, VCRedrawEvent = 1 << 27
    }

    /// <summary>
    /// The angle is in radians: ShuttlePB converts it to degrees first, so 0.1309 rad becomes 7.5
    /// degrees and yields 0.4.
    /// </summary>
    public delegate double LiftCoefficientDelegate(double angleOfAttack);

    /// <summary>
    /// A vessel class's callbacks; the host reaches the vessel through This and its own defaults
    /// through Base.
    /// </summary>
    public interface Vessel2
    {
        /// <summary>
        /// Vessel.Init sets This before it returns the handle, so SetClassCaps can already write
        /// through it, as ShuttlePB does.
        /// </summary>
        Vessel This { get; set; }
        Vessel2 Base { get; set; }
        /// <summary>
        /// Read-only; ShuttlePB returns SetClassCaps alone, so only that callback reaches its
        /// managed code.
        /// </summary>
        Vessel2Callback CallbackSetting { get; }
        double LiftCoefficient(double angleOfAttack);
        /// <summary>
        /// Called by Vessel.Exit while the native Vessel2 still exists, just before it is deleted.
        /// </summary>
        void DisposeThis();
        void SetClassCaps(IntPtr configuration);
        void SaveState(IntPtr scenario);
        void LoadStateEx(IntPtr scenario, IntPtr status);
        void SetStateEx(VesselStatus2 status);
        void PostCreation();
        void FocusChanged(bool getFocus, IntPtr newVessel, IntPtr oldVessel);
        void PreStep(double simt, double simdt, double mjd);
        void PostStep(double simt, double simdt, double mjd);
        bool PlaybackEvent(double simt, double event_t, string event_type, string event_name);
        void VisualCreated(IntPtr vis, int refCount);
        void VisualDestroyed(IntPtr vis, int refCount);
        void DrawHUD(int mode, HudPaintSpecification hps, IntPtr hDC);
        void RCSMode(int mode);
        void ADCtrlMode(int mode);
        void HUDMode(int mode);
        void MFDMode(int mfd, int mode);
        void NavMode(int mode, bool active);
        void DockEvent(int dock, IntPtr mate);
        void Animate(double simt);
        int ConsumeDirectKey(IntPtr keyState);
        int ConsumeBufferedKey(int key, bool down, IntPtr keyState);
        bool LoadGenericCockpit();
        bool LoadPanel(int id);
        bool PanelMouseEvent(int id, int mouseEvent, int mx, int my);
        bool PanelRedrawEvent(int id, int mouseEvent, IntPtr surface);
        bool LoadVC(int id);
        bool VCMouseEvent(int id, int mouseEvent, Vector3 p);
        bool VCRedrawEvent(int id, int mouseEvent, IntPtr surface);
    }

    /// <summary>
    /// One vessel's state and settings in the host.
    /// </summary>
    public interface Vessel
    {
        IntPtr Handle { get; }
        string Name { get; }
        string ClassName { get; }
        int FlightModel { get; }
        int DamageModel { get; }
        bool FocusEnabled { get; set; }
        double Size { get; set; }
        double ClipRadius { get; set; }
        /// <summary>
        /// Read-only and includes propellant: after ShuttlePB's SetClassCaps it is 500 empty plus
        /// 750 propellant, 1250.
        /// </summary>
        double Mass { get; }
        double EmptyMass { get; set; }
        double ISP { get; }
        void SetVisibilityLimit(double vislimit, double spotlimit);
        void SetVisibilityLimit(double vislimit);
        CW CW { set; }
        double WingAspect { get; set; }
        double WingEffectiveness { get; set; }
        double PitchMomentScale { get; set; }
        double BankMomentScale { get; set; }
        double TrimScale { get; set; }
        uint AddMesh(IntPtr mesh);
        /// <summary>
        /// Overloads without an offset place the mesh at (0, 0, 0); string names are copied to ANSI
        /// for the native call and freed right after it.
        /// </summary>
        uint AddMesh(string name);
        uint AddMesh(IntPtr mesh, Vector3 offset);
        uint AddMesh(string name, Vector3 offset);
        IntPtr CreatePropellantResource(double maxmass, double mass, double efficiency);
        IntPtr CreatePropellantResource(double maxmass, double mass);
        /// <summary>
        /// Passes mass -1.0 and efficiency 1.0; in the shuttle tests CreatePropellantResource(750)
        /// gives a FuelMass of 750, equal to its maximum.
        /// </summary>
        IntPtr CreatePropellantResource(double maxmass);
        uint AddExhaust(IntPtr thruster, double lengthScale, double widthScale, double lengthOffset);
        uint AddExhaust(IntPtr thruster, double lengthScale, double widthScale, double lengthOffset, IntPtr texture);
        uint AddExhaust(IntPtr thruster, double lengthScale, double widthScale);
        uint AddExhaust(IntPtr thruster, double lengthScale, double widthScale, IntPtr texture);
        IntPtr AddExhaustStream(IntPtr thruster);
        /// <summary>
        /// The spec is copied into a 120-byte native buffer that is not freed here, so later
        /// changes to particleStream do not reach the stream.
        /// </summary>
        IntPtr AddExhaustStream(IntPtr thruster, ParticleStreamSpecification particleStream);
        IntPtr AtmosphereReference { get; }
        double AtmosphereTemperature { get; }
        double AtmosphereDensity { get; }
        double AtmospherePressure { get; }
        double DynamicPressure { get; }
        double MachNumber { get; }
        double GetThrusterLevel(IntPtr thruster);
        void SetThrusterLevel(IntPtr thruster, double level);
        double Drag { get; }
        double Lift { get; }
        void ClearPropellantResources();
        IntPtr GetPropellantHandleByIndex(uint index);
        void SetDefaultPropellantResource(IntPtr propellant);
        void SetPropellantMaxMass(IntPtr propellant, double maxMass);
        double GetPropellantMaxMass(IntPtr propellant);
        void SetPropellantEfficiency(IntPtr propellant, double efficiency);
        double GetPropellantEfficiency(IntPtr propellant);
        void SetPropellantMass(IntPtr propellant, double mass);
        double GetPropellantMass(IntPtr propellant);
        double GetPropellantFlowrate(IntPtr propellant);
        uint PropellantCount { get; }
        double TotalPropellantMass { get; }
        double TotalPropellantFlowrate { get; }
        double FuelMass { get; set; }
        double FuelRate { get; }
        double MaxFuelMass { get; set; }
        uint CreateAnimation(double initial_state);
        IntPtr AddAnimationComponent(uint animation, double state0, double state1, MeshGroupTransformation transformation);
        IntPtr AddAnimationComponent(uint animation, double state0, double state1, MeshGroupTransformation transformation, IntPtr parent);
        /// <summary>
        /// Its setter throws AccessViolationException when the host reports extended vessel masses
        /// disabled, so assignments can fail at run time.
        /// </summary>
        double GravityGradientDamping { get; set; }
        void SetSurfaceFrictionCoefficients(double longitudinal, double latitudinal);
        double MaxWheelbrakeForce { set; }
        void SetWheelbrakeLevel(double level);
        void SetWheelbrakeLevel(double level, int which);
        void SetWheelbrakeLevel(double level, int which, bool permanent);
        double GetWheelbrakeLevel(int which);
        void InitNavRadios(uint navRadios);
        bool IsTransponderEnabled { set; }
        /// <summary>
        /// Returns null for a key with no entry rather than throwing.
        /// </summary>
        object GetAirFoilCoefficientFunctionContext(IntPtr key);
        void SetMeshVisibilityMode(uint mesh, short mode);
        void AddBeacon(BeaconLightSpecification beacon);
        /// <summary>
        /// Write-only; sent as the enum's int value, so Disabled is 0, Rotation 1 and Translation
        /// 2.
        /// </summary>
        AttitudeMode AttitudeMode { set; }
    }
}
