/*
 * Binds each native vessel handle to a managed ShuttlePB object through the wrapper when the
 * vessel is created, and releases that binding when it exits.
 */
using Orbiter.Interfaces;
using Orbiter.StockVessels;
using Orbiter.Wrapper;
using System;
namespace ShuttlePBdotNET
{
    public class ShuttlePBdotNETModule : VesselModule
    {
        public void InitModule(IntPtr nativeDLL)
        {
        }
        public void ExitModule(IntPtr nativeDLL)
        {
        }
        public IntPtr InitVessel(IntPtr vessel, int flightModel)
        {
            // A new ShuttlePB is built on every call, so each vessel handle gets its own instance
            // rather than sharing one held by this module.
            return Orbiter.Wrapper.Vessel.Init(vessel, flightModel, new ShuttlePB());
        }
        public void ExitVessel(IntPtr vessel)
        {
            Orbiter.Wrapper.Vessel.Exit(vessel);
        }
    }
}
