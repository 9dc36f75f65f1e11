/*
 * Static facade over global Module1 entry points: IntPtr handles are turned into raw pointers with
 * ToPointer, native pointers come back wrapped in new IntPtr values, and the clock, frame rate and
 * pause values are properties that call the native side on every read instead of caching.
 */
using System;
using System.Runtime.InteropServices;
using Orbiter.Interfaces;

namespace Orbiter.Wrapper
{
    public class OAPI
    {
        /// <summary>
        /// Copies each field out of the native ATMCONST into a managed value, so the result stays
        /// valid after the native struct changes; null for a body that has no atmosphere.
        /// </summary>
        unsafe public static AtmosphereConstants? GetPlanetAtmConstants(IntPtr body)
        {
            ATMCONST* native = Module1.oapiGetPlanetAtmConstants(body.ToPointer());
            if (native == null) return null;
            // C0 is the only composite field and is rebuilt component by component as a managed
            // Vector3.
            return new AtmosphereConstants(
                native->p0, 
                native->RD, 
                native->RDV, 
                native->lapserate, 
                native->T0,
                native->altlimit, 
                native->gamma, 
                native->R, 
                native->k,
                new Vector3(native->C0.x, native->C0.y, native->C0.z) 
            );
        }
        public static double GetInducedDrag(double cl, double aspectRatio, double efficiency) {
            return Module1.oapiGetInducedDrag(cl, aspectRatio, efficiency);
        }
        public static double GetWaveDrag(double mach, double mach1, double mach2, double mach3, double maximumWaveDragCoefficient ) {
            return Module1.oapiGetWaveDrag(mach, mach1, mach2, mach3, maximumWaveDragCoefficient);
        }
        unsafe public static void ParticleSetLevelReference(IntPtr particleStream, DoublePointer reference) {
            // The native side receives the address of the double wrapped by the DoublePointer, not
            // its current value.
            Module1.oapiParticleSetLevelRef(particleStream.ToPointer(), (double*)reference.Native.ToPointer());
        }
        unsafe public static IntPtr LoadMeshGlobal(string name) {
            // The name is copied into unmanaged ANSI memory because the native call takes an sbyte
            // pointer; the copy is freed as soon as the call returns, so it lives only for that
            // call.
            IntPtr cname = Marshal.StringToHGlobalAnsi(name);
            IntPtr result = new IntPtr(Module1.oapiLoadMeshGlobal((sbyte*)cname));
            Marshal.FreeHGlobal(cname);
            return result;
        }       
        unsafe public static IntPtr CreateTextureSurface(int width, int height ) {
            return new IntPtr(Module1.oapiCreateTextureSurface(width, height));
        }
        unsafe public static IntPtr GetTextureHandle(IntPtr mesh, uint textureIndex ) {
            // new IntPtr wraps whatever pointer comes back, so a null native result surfaces as
            // IntPtr.Zero rather than as an exception.
            return new IntPtr(Module1.oapiGetTextureHandle(mesh.ToPointer(), textureIndex));
        }
        unsafe public static void Blt( IntPtr target, IntPtr source, int targetX, int targetY, int sourceX, int sourceY, int width, int height ) {
            // Shorter overload: forwards everything and fills colorKey with UInt32.MaxValue, every
            // bit set.
            Blt(target, source, targetX, targetY, sourceX, sourceY, width, height, UInt32.MaxValue);
        }
        unsafe public static void Blt(IntPtr target, IntPtr source, int targetX, int targetY, int sourceX, int sourceY, int width, int height, uint colorKey) {
            // Coordinates and sizes pass through untouched; no clipping or bounds check happens on
            // the managed side.
            Module1.oapiBlt(target.ToPointer(), source.ToPointer(), targetX, targetY, sourceX, sourceY, width, height, colorKey);
        }
        /// <summary>
        /// Simulation time in seconds
        /// </summary>
        public static double SimTime { 
            get { return Module1.oapiGetSimTime(); }
        }
        public static double SimStep {
            get { return Module1.oapiGetSimStep(); }
        }
        public static double SysTime {
            get { return Module1.oapiGetSysTime(); }
        }
        public static double SysStep {
            get { return Module1.oapiGetSysStep(); }
        }
        public static double SimMJD {
            get { return Module1.oapiGetSimMJD(); }
        }
        public static double SysMJD {
            get { return Module1.oapiGetSysMJD(); }
        }
        public static double FrameRate {
            get { return Module1.oapiGetFrameRate(); }
        }
        public static double TimeAcceleration {
            get { return Module1.oapiGetTimeAcceleration(); }
            // Writes straight through to the native setter with no range check here.
            set { Module1.oapiSetTimeAcceleration(value); }
        }
        public static bool Pause {
            [return: MarshalAs(UnmanagedType.U1)]
            get { return Module1.oapiGetPause(); }
            [param: MarshalAs(UnmanagedType.U1)]
            set { Module1.oapiSetPause(value); }
        }
    }
}
