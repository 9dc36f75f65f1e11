/*
 * Managed wrapper around one native Vessel2 pointer: each lifecycle, step, input, panel and event
 * method forwards the stored pointer and its arguments unchanged to a Module1 entry point and
 * returns that result, with no managed-side state or checks in between. This and Base are plain
 * stored references that the class only holds and returns. Dispose follows the standard pattern,
 * with Dispose(true) calling ReleaseResources.
 */
using System;
using System.Runtime.InteropServices;

namespace Orbiter.Wrapper
{
    public class Vessel2Base : Orbiter.Interfaces.Vessel2, IDisposable
    {
        /// <summary>
        /// Holds whatever the This setter stores; only that property's getter reads it, and it
        /// stays null until assigned.
        /// </summary>
        private Orbiter.Interfaces.Vessel me;
        /// <summary>
        /// Same for Base: a plain stored reference, null until its setter runs.
        /// </summary>
        private Orbiter.Interfaces.Vessel2 myBase;
        /// <summary>
        /// Stored as given; every forwarding method passes it on without a null check.
        /// </summary>
        unsafe private Vessel2* vessel2;

        /// <summary>
        /// Only the native pointer is set; This and Base start null.
        /// </summary>
        unsafe public Vessel2Base(Vessel2* vessel2) {
            this.vessel2 = vessel2;
        }
        private void ReleaseResources() {
        }
        public virtual Orbiter.Interfaces.Vessel This {
            // No validation or copying: the getter returns exactly the reference last assigned.
            get { return me; }
            set { me = value; }
        }
        public virtual Orbiter.Interfaces.Vessel2 Base {
            get { return myBase; }
            set { myBase = value; }
        }
        public virtual void DisposeThis() {
        }
        /// <summary>
        /// The callbacks that the native Vessel2 sends to the managed vessel.
        /// </summary>
        unsafe public virtual Orbiter.Interfaces.Vessel2Callback CallbackSetting {
            get { return Module1.CallbackSetting(vessel2); }
        }
        /// <summary>
        /// The lift coefficient that the host gets from the native Vessel2 at this angle of attack.
        /// </summary>
        unsafe public virtual double LiftCoefficient(double angleOfAttack) {
            return Module1.LiftCoefficient(vessel2, angleOfAttack);
        }
        unsafe public virtual void SetClassCaps(IntPtr configuration) {
            // Each lifecycle method forwards its arguments in the order received, with no
            // conversion of the IntPtr handles.
            Module1.re(vessel2, configuration);	
        }
        unsafe public virtual void SaveState(IntPtr scenario) {
            Module1.rf(vessel2, scenario);
        }
        unsafe public virtual void LoadStateEx(IntPtr scenario, IntPtr status) {
            Module1.rg(vessel2, scenario, status);
        }
        unsafe public virtual void SetStateEx(Orbiter.Interfaces.VesselStatus2 status) {
            // The status object is handed over as is; no copy is made on the managed side.
            Module1.rh(vessel2, status);
        }
        unsafe public virtual void PostCreation() {
            Module1.ri(vessel2);
        }
        unsafe public virtual void FocusChanged( [MarshalAs(UnmanagedType.U1)] bool getFocus, IntPtr newVessel, IntPtr oldVessel) {
            Module1.rj(vessel2, getFocus, newVessel, oldVessel);
        }
        unsafe public virtual void PreStep(double simt, double simdt, double mjd) {
            // PreStep and PostStep take the same three time values and differ only in the entry
            // point they reach.
            Module1.rk(vessel2, simt, simdt, mjd);
        }
        unsafe public virtual void PostStep(double simt, double simdt, double mjd) {
            Module1.rl(vessel2, simt, simdt, mjd);
        }
        /// <summary>
        /// The U1 marshalling attributes on bool returns and parameters describe a one-byte bool
        /// for callers that reach these methods through interop; direct managed calls are
        /// unaffected.
        /// </summary>
        [return: MarshalAs(UnmanagedType.U1)]
        unsafe public virtual bool PlaybackEvent(double simt, double event_t, string event_type, string event_name) {
            // Both strings are passed on as managed strings, unconverted here.
            return Module1.rm(vessel2, simt, event_t, event_type, event_name);
        }
        unsafe public virtual void VisualCreated(IntPtr vis, int refCount) {
            Module1.rn(vessel2, vis, refCount);
        }
        unsafe public virtual void VisualDestroyed(IntPtr vis, int refCount) {
            Module1.ro(vessel2, vis, refCount);
        }
        unsafe public virtual void DrawHUD(int mode, Orbiter.Interfaces.HudPaintSpecification hps, IntPtr hDC) {
            // The HUD paint specification and device context handle go through untouched; mode is
            // not checked.
            Module1.rp(vessel2, mode, hps, hDC);
        }
        unsafe public virtual void RCSMode(int mode) {
            Module1.rq(vessel2, mode);
        }
        unsafe public virtual void ADCtrlMode(int mode) {
            Module1.rr(vessel2, mode);
        }
        unsafe public virtual void HUDMode(int mode) {
            Module1.rs(vessel2, mode);
        }
        unsafe public virtual void MFDMode(int mfd, int mode) {
            // Both integers pass through unchecked, like the single-mode notifications above.
            Module1.rt(vessel2, mfd, mode);
        }
        unsafe public virtual void NavMode(int mode, [MarshalAs(UnmanagedType.U1)] bool active ) {
            Module1.ru(vessel2, mode, active);
        }
        unsafe public virtual void DockEvent(int dock, IntPtr mate) {
            Module1.rv(vessel2, dock, mate);
        }
        unsafe public virtual void Animate(double simt) {
            Module1.rw(vessel2, simt);
        }
        unsafe public virtual int ConsumeDirectKey(IntPtr keyState) {
            // Returns the native int unchanged, so its meaning is set by the native side.
            return Module1.rx(vessel2, keyState);
        }

        unsafe public virtual int ConsumeBufferedKey(int key, [MarshalAs(UnmanagedType.U1)]bool down, IntPtr keyState) {
            // Same as ConsumeDirectKey, adding the key code and its down state ahead of the
            // key-state buffer.
            return Module1.ry(vessel2, key, down, keyState);
        }
        [return: MarshalAs(UnmanagedType.U1)]
        unsafe public virtual bool LoadGenericCockpit() {
            return Module1.rz(vessel2);
        }
        [return: MarshalAs(UnmanagedType.U1)]
        unsafe public virtual bool LoadPanel(int id) {
            // The bool result comes straight from the native side, as for every panel and VC
            // method below.
            return Module1.sa(vessel2, id);
        }
        [return: MarshalAs(UnmanagedType.U1)]
        unsafe public virtual bool PanelMouseEvent(int id, int mouseEvent, int mx, int my ) {
            return Module1.sb(vessel2, id, mouseEvent, mx, my);
        }
        [return: MarshalAs(UnmanagedType.U1)]
        unsafe public virtual bool PanelRedrawEvent(int id, int mouseEvent, IntPtr surface) {
            return Module1.sc(vessel2, id, mouseEvent, surface);
        }
        [return: MarshalAs(UnmanagedType.U1)]
        unsafe public virtual bool LoadVC(int id) {
            return Module1.sd(vessel2, id);
        }
        [return: MarshalAs(UnmanagedType.U1)]
        unsafe public virtual bool VCMouseEvent( int id, int mouseEvent, Orbiter.Interfaces.Vector3 p ) {
            // The Vector3 is passed on as received.
            return Module1.se(vessel2, id, mouseEvent, p);
        }
        [return: MarshalAs(UnmanagedType.U1)]
        unsafe public virtual bool VCRedrawEvent(int id, int mouseEvent, IntPtr surface) {
            return Module1.sf(vessel2, id, mouseEvent, surface);
        }
        protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing) {
            // Only the disposing path runs ReleaseResources.
            if (disposing) {
                ReleaseResources();
            }
        }

        public void Dispose() {
            Dispose(true);
            // SuppressFinalize follows the same standard pattern as in Vessel.
            GC.SuppressFinalize(this);
        }
    }


}
