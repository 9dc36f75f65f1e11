/*
 * Managed wrapper around one native VESSEL pointer: almost every property and method forwards the
 * stored pointer plus its arguments to a Module1 entry point and returns the result, wrapping
 * native pointers as IntPtr and native ANSI strings as managed strings. Convenience overloads fill
 * in fixed default arguments and either call a fuller overload or reach the same entry point
 * directly. Each instance also creates two Hashtables for airfoil coefficient delegates, the
 * key-indexed one serving GetAirFoilCoefficientFunctionContext. Dispose follows the standard
 * pattern, with Dispose(true) calling ReleaseResources.
 */
using System;
using System.Runtime.InteropServices;
using System.Collections;

namespace Orbiter.Wrapper
{
    /// <summary>
    /// Informs. about the base vessel class functionality
    /// </summary>
    public partial class Vessel : Orbiter.Interfaces.Vessel, IDisposable
    {
	    /// <summary>
	    /// The native object every member goes through; it is stored as given and nothing in this
	    /// class checks it for null.
	    /// </summary>
	    unsafe private VESSEL* vessel;
        private Orbiter.Interfaces.LiftCoefficientDelegate liftCoefficientDelegate;
        /// <summary>
        /// Created in the constructor together with the key table, so neither table is null once an
        /// instance exists.
        /// </summary>
        private Hashtable coefficientDelegatesByAirFoil;
        /// <summary>
        /// Boxed IntPtr keys compare by address value, so any IntPtr holding the same address finds
        /// the same entry.
        /// </summary>
        private Hashtable coefficientDelegatesByKey;

        /// <summary>
        /// Keeps the pointer as is and starts both delegate tables empty.
        /// </summary>
        unsafe public Vessel( VESSEL* vessel ) {
            this.vessel = vessel;
            this.coefficientDelegatesByAirFoil = new Hashtable();
            this.coefficientDelegatesByKey = new Hashtable();
        }

        private void ReleaseResources() {
        }

        unsafe public virtual IntPtr Handle {
            get { 
		        // A null native handle becomes IntPtr.Zero.
		        return new IntPtr( Module1.vd( vessel ) );
	        }
        }

        unsafe public virtual string Name {
            get {
                // PtrToStringAnsi copies the native characters into a new managed string, so later
                // changes to the native buffer do not affect it; a zero pointer gives null.
                return Marshal.PtrToStringAnsi( new IntPtr( Module1.ve( vessel )));
            }
        }

        unsafe public virtual string ClassName {
            get { 
                // Same conversion as Name, with the same null result for a zero pointer.
                return Marshal.PtrToStringAnsi( new IntPtr( Module1.vf( vessel ) ) );
            }
        }

        unsafe public virtual int FlightModel { 
            get { 
		        return Module1.vg( vessel );
	        }
        }
        unsafe public virtual int DamageModel { 
            get { 
		        return Module1.vh( vessel );
	        }
        }

        unsafe public virtual bool FocusEnabled { 
            [return: MarshalAs(UnmanagedType.U1)]
            get { 
		        return Module1.vi( vessel );
	        }
            [param: MarshalAs(UnmanagedType.U1)]
            set { 
		        Module1.vj( vessel, value );
	        }
        }
        unsafe public virtual double Size { 
            get { 
		        return Module1.vk( vessel );
	        }
            set { 
		        Module1.vl( vessel, value );
	        }
        }
        unsafe public virtual double ClipRadius {
            get { 
		        return Module1.vn( vessel );
	        }
            set { 
		        Module1.vp( vessel, value );
	        }
        }

        /// <summary>
        /// Read-only here, unlike EmptyMass below, which has a native setter as well.
        /// </summary>
        unsafe public virtual double Mass {
            get { 
		        return Module1.wb( vessel );
	        }
        }
        unsafe public virtual double EmptyMass { 
            get { 
		        return Module1.vq( vessel );
	        }
            set { 
		        Module1.vr( vessel, value );
	        }
        }
        unsafe public virtual double ISP { 
            get { 
		        return Module1.yf( vessel );
	        }
        }
        /// <summary>
        /// The two-argument form forwards both limits unchanged; the one-argument form below fixes
        /// spotlimit.
        /// </summary>
        unsafe public virtual void SetVisibilityLimit( double vislimit, double spotlimit ) {
	         Module1.vm(vessel, vislimit, spotlimit );
        }
        public virtual void SetVisibilityLimit(double vislimit) {
            // Forwards to the two-argument overload with spotlimit -1.
            SetVisibilityLimit(vislimit, -1);
        }
        unsafe public virtual Orbiter.Interfaces.CW CW { 
            set { 
		        // Write-only; the four fields go out in the order ZPositive, ZNegative, X, Y, so
		        // the struct's own field order does not matter here.
		        Module1.wp(vessel, value.ZPositive, value.ZNegative, value.X, value.Y );
	        }
        }

        //Wings
        unsafe public virtual double WingAspect { 
            get { 
		        return Module1.wq( vessel );
	        }
            set { 
		        Module1.wr( vessel, value );
	        }
        }
        unsafe public virtual double WingEffectiveness { 
            get { 
		        return Module1.ws( vessel );
	        }
            set { 
		        Module1.wt( vessel, value );
	        }
        }
        unsafe public virtual double PitchMomentScale { 
            get { 
		        return Module1.ww( vessel );
	        }
            set { 
		        Module1.wx( vessel, value );
	        }
        }
        unsafe public virtual double BankMomentScale { 
            get { 
		        return Module1.yz( vessel );
	        }
            set { 
		        Module1.za( vessel, value );
	        }
        }
        unsafe public virtual double TrimScale { 
            get { 
		        return Module1.wy( vessel );
	        }
            set { 
		        Module1.wz( vessel, value );
	        }
        }

        public virtual uint AddMesh( IntPtr mesh ) {
            // Both one-argument AddMesh overloads supply a zero offset vector (0, 0, 0) and defer
            // to the two-argument overloads.
            return AddMesh(mesh, new Orbiter.Interfaces.Vector3(0, 0, 0));
        }

        public virtual uint AddMesh(string name)
        {
            return AddMesh(name, new Orbiter.Interfaces.Vector3(0,0,0));
        }

        unsafe public virtual IntPtr CreatePropellantResource(double maxmass, double mass, double efficiency) {
            // Each CreatePropellantResource overload reaches the same entry point; the shorter
            // ones fill in fixed values.
            return new IntPtr( Module1.xi( vessel, maxmass, mass, efficiency ) );
        }
        unsafe public virtual IntPtr CreatePropellantResource(double maxmass, double mass) {
            // Fills efficiency with 1.0.
            return new IntPtr( Module1.xi( vessel, maxmass, mass, 1.0 ) );
        }
        unsafe public virtual IntPtr CreatePropellantResource(double maxmass) {
            // Fills mass with -1.0 and efficiency with 1.0.
            return new IntPtr( Module1.xi( vessel, maxmass, -1.0, 1.0 ) );
        }

        //Thruster
        unsafe public virtual uint AddExhaust( IntPtr thruster, double lengthScale, double widthScale, double lengthOffset ) {
	        // Passes a null texture; the overloads with lengthOffset and those without reach two
	        // different argument shapes of Module1.yt.
	        return Module1.yt( vessel, thruster.ToPointer(), lengthScale, widthScale, lengthOffset, null );
        }
        unsafe public virtual uint AddExhaust(IntPtr thruster, double lengthScale, double widthScale, double lengthOffset, IntPtr texture) {
            // IntPtr.Zero as texture turns into a null pointer through ToPointer, giving the same
            // call as the texture-less overload.
            return Module1.yt(vessel, thruster.ToPointer(), lengthScale, widthScale, lengthOffset, texture.ToPointer());
        }
        unsafe public virtual uint AddExhaust(IntPtr thruster, double lengthScale, double widthScale) {
            return Module1.yt(vessel, thruster.ToPointer(), lengthScale, widthScale, null);
        }
        unsafe public virtual uint AddExhaust(IntPtr thruster, double lengthScale, double widthScale, IntPtr texture) {
            return Module1.yt(vessel, thruster.ToPointer(), lengthScale, widthScale, texture.ToPointer());
        }
        unsafe public virtual IntPtr AddExhaustStream(IntPtr thruster) {
            // Passes a null stream specification, unlike the overload below.
            return new IntPtr(Module1.yu(vessel, thruster.ToPointer(), null));
        }
        unsafe public virtual IntPtr AddExhaustStream(IntPtr thruster, Orbiter.Interfaces.ParticleStreamSpecification particleStream) {
            // Reserves a fixed 120-byte native block through Module1.@new for the specification;
            // the marshalled layout of ParticleStreamSpecification has to fit in those 120 bytes,
            // since StructureToPtr writes its full size into the block.
            PARTICLESTREAMSPEC* pss = (PARTICLESTREAMSPEC*)Module1.@new(120/*size of stream spec*/);
            IntPtr pPSS = new IntPtr(pss);
            // false because the block is freshly allocated and holds no earlier structure whose
            // references would need releasing first.
            Marshal.StructureToPtr(particleStream, pPSS, false );
            // The block's address goes to the native call; this method keeps no reference to it
            // afterwards.
            return new IntPtr( Module1.yu( vessel, thruster.ToPointer(), pss));
        }

        unsafe public virtual IntPtr AtmosphereReference {
            get {
		        return new IntPtr( Module1.wc( vessel ) );
	        }
        }
        unsafe public virtual double AtmosphereTemperature { 
            get { 
		        return Module1.wd( vessel );
	        }
        }
        unsafe public virtual double AtmosphereDensity { 
            get { 
		        return Module1.we( vessel );
	        }
        }
        unsafe public virtual double AtmospherePressure { 
            get { 
		        return Module1.wf( vessel );
	        }
        }
        unsafe public virtual double DynamicPressure { 
            get { 
		        return Module1.wg( vessel );
	        }
        }
        unsafe public virtual double MachNumber { 
            get { 
		        return Module1.wh( vessel );
	        }
        }
        unsafe public virtual double GetThrusterLevel(IntPtr thruster) {
            // Thruster handles travel as IntPtr and are unwrapped with ToPointer, as in the
            // propellant methods.
            return Module1.yd(vessel, thruster.ToPointer());
        }
        unsafe public virtual void SetThrusterLevel(IntPtr thruster, double level) {
            Module1.ye(vessel, thruster.ToPointer(), level);
        }

        unsafe public virtual double Drag { 
            get { 
		        return Module1.xc( vessel );
	        }
        }
        unsafe public virtual double Lift {
            get { 
		        return Module1.xb( vessel );
	        }
        }

        #region Propellant Resources
        unsafe public virtual void ClearPropellantResources() { 
	        Module1.xk( vessel );
        }
        unsafe public virtual IntPtr GetPropellantHandleByIndex( uint index ) {
            // The index is forwarded without any managed-side range check; whatever pointer comes
            // back is wrapped, null giving IntPtr.Zero.
            return new IntPtr(Module1.xm(vessel, index));
        }
        unsafe public virtual void SetDefaultPropellantResource(IntPtr propellant) {
            // Every propellant accessor takes a handle such as CreatePropellantResource or
            // GetPropellantHandleByIndex returns and passes it back unwrapped.
            Module1.xw(vessel, propellant.ToPointer());
        }
        unsafe public virtual void SetPropellantMaxMass(IntPtr propellant, double maxMass) {
            Module1.xo(vessel, propellant.ToPointer(), maxMass);
        }
        unsafe public virtual double GetPropellantMaxMass(IntPtr propellant) {
            return Module1.xn(vessel, propellant.ToPointer());
        }
        unsafe public virtual void SetPropellantEfficiency(IntPtr propellant, double efficiency) {
            Module1.xt(vessel, propellant.ToPointer(), efficiency);
        }
        unsafe public virtual double GetPropellantEfficiency(IntPtr propellant) {
            return Module1.xs(vessel, propellant.ToPointer());
        }
        unsafe public virtual void SetPropellantMass(IntPtr propellant, double mass) {
            Module1.xq(vessel, propellant.ToPointer(), mass);
        }
        unsafe public virtual double GetPropellantMass(IntPtr propellant) {
            return Module1.xp(vessel, propellant.ToPointer());
        }
        unsafe public virtual double GetPropellantFlowrate(IntPtr propellant) {
            return Module1.xu(vessel, propellant.ToPointer());
        }
    
        unsafe public virtual uint PropellantCount {
            get { 
		        return Module1.xl( vessel );
	        }
        }
        unsafe public virtual double TotalPropellantMass { 
            get { 
		        return Module1.xr( vessel );
	        }
        }
        unsafe public virtual double TotalPropellantFlowrate { 
            get { 
		        return Module1.xv( vessel);
	        }
        }
        #endregion

        unsafe public virtual double FuelMass {
            get { 
		        return Module1.xz( vessel );
	        } 
            set { 
		        Module1.ya( vessel, value );
	        }
        }
        unsafe public virtual double FuelRate { 
            get { 
		        return Module1.yb( vessel );
	        }
        }
        unsafe public virtual double MaxFuelMass {
            get { 
		        return Module1.xx( vessel );
	        }
            set { 
		        Module1.xy( vessel, value );
	        }
        }

        #region Animation
        unsafe public virtual uint CreateAnimation(double initial_state) {
	        return Module1.yp( vessel, initial_state );
        }
        unsafe public virtual IntPtr AddAnimationComponent(uint animation, double state0, double state1, Orbiter.Interfaces.MeshGroupTransformation transformation) {
            // The transformation's Native pointer is reinterpreted as MGROUP_TRANSFORM*, so it
            // must address a native transform record such as the one a MeshGroupTransformation
            // receives through SetNative; this overload passes null as parent.
            return new IntPtr( Module1.yq( vessel, animation, state0, state1, (MGROUP_TRANSFORM*)transformation.Native.ToPointer(), null));
        }
        unsafe public virtual IntPtr AddAnimationComponent(uint animation, double state0, double state1, Orbiter.Interfaces.MeshGroupTransformation transformation, IntPtr parent) {
            // IntPtr.Zero as parent yields the same null pointer the other overload passes.
            return new IntPtr( Module1.yq( vessel, animation, state0, state1, (MGROUP_TRANSFORM*)transformation.Native.ToPointer(), parent.ToPointer()));
        }
        #endregion

        unsafe public virtual double GravityGradientDamping {
            get { 
		        return Module1.vz( vessel );
	        }
            set {
                // The native result is the only failure signal: false raises
                // AccessViolationException with a fixed message, and a true result returns
                // silently.
                if( !Module1.wa(vessel, value) ) throw new AccessViolationException("Extended vessel masses are disabled!");
	        }
        }

        unsafe public virtual void SetSurfaceFrictionCoefficients(double longitudinal, double latitudinal) {
            Module1.vu(vessel, longitudinal, latitudinal);
        }
        unsafe public virtual double MaxWheelbrakeForce {
            set { 
                Module1.yv( vessel, value );
            }
        }
        unsafe public virtual void SetWheelbrakeLevel( double level ) {
            // Defaults which to 0 and permanent to true.
            SetWheelbrakeLevel(level, 0, true);
        }
        unsafe public virtual void SetWheelbrakeLevel(double level, int which) {
            // Defaults permanent to true.
            SetWheelbrakeLevel(level, which, true);
        }
        unsafe public virtual void SetWheelbrakeLevel(double level, int which, [MarshalAs(UnmanagedType.U1)] bool permanent ) {
	        Module1.yw( vessel, level, which, permanent);
        }
        unsafe public virtual double GetWheelbrakeLevel(int which)
        {
	        return Module1.yx( vessel, which );
        }

        unsafe public virtual void InitNavRadios(uint navRadios) {
            Module1.yj(vessel, navRadios);
        }

        unsafe public virtual bool IsTransponderEnabled { 
            // Write-only: the flag can be set but not read back through this property.
            [param: MarshalAs(UnmanagedType.U1)]
            set {
		        Module1.yk( vessel, value );
	        }
        }

        public virtual Object GetAirFoilCoefficientFunctionContext( IntPtr key ) {
            // Hashtable's indexer returns null for a key with no entry, so an unknown key gives
            // null rather than an exception.
            return coefficientDelegatesByKey[key];
        }

        unsafe public virtual void SetMeshVisibilityMode(uint mesh, short mode) {
            // The short is reinterpreted as ushort in the default unchecked context, so negative
            // modes wrap around: -1 arrives as 65535.
            Module1.yo(vessel, mesh, (ushort)mode);
        }
        unsafe public virtual void AddBeacon(Orbiter.Interfaces.BeaconLightSpecification beacon ) {
            // The beacon's native memory is handed over by address as BEACONLIGHTSPEC*, not copied
            // here.
            Module1.yy(vessel, (BEACONLIGHTSPEC*)beacon.Native.ToPointer());
        }

        //Attitude control
        unsafe public virtual Orbiter.Interfaces.AttitudeMode AttitudeMode { 
            set { 
                // The enum reaches the native side as its underlying int value.
                Module1.yi(vessel, (int)value);
            }
        }
   
        protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing) {
            // Only the disposing path runs ReleaseResources.
            if (disposing) {
                ReleaseResources();
            }
	    }   
        public void Dispose() {
		    Dispose(true);
		    // SuppressFinalize after Dispose(true) follows the standard IDisposable pattern.
		    GC.SuppressFinalize(this);
	    }       
    } //Vessel
 
}
