/*
 * Drives the ShuttlePBdotNET add-on only through the entry points the host calls by name, then
 * checks the managed shuttle behind the returned handle. Every test gets its own module load and
 * PB-01 vessel, because xUnit makes a new class instance per test, and InitVessel must run
 * InitModule before ovcInit so the launcher exists.
 */
using System;
using System.IO;
using System.Reflection;
using System.Runtime.CompilerServices;
using Orbiter.Interfaces;
using Xunit;

namespace ShuttlePBdotNET.Tests
{
    /// <summary>
    /// The ShuttlePBdotNET add-on through its entry points, as the host stand-in calls them.
    /// </summary>
    public class ShuttlePBTests
    {
        readonly Assembly module = Host.Load("ShuttlePBdotNET");
        readonly IntPtr hVessel = Host.CreateVessel("PB-01", "ShuttlePB");

        IntPtr InitVessel()
        {
            Host.Call(module, "InitModule", new IntPtr(42));
            // The handle 42 passed to InitModule is what the first test expects to find in
            // Module1.dllHandle.
            return (IntPtr)Host.Call(module, "ovcInit", hVessel, 1);
        }

        [Fact]
        public void LauncherInitialisesTheAddOnAndKeepsTheDllHandle()
        {
            IntPtr vessel = InitVessel();
            Assert.Equal(new IntPtr(42), module.GetType("Module1").GetField("dllHandle").GetValue(null));
            Assert.Equal("Orbiter.StockVessels.ShuttlePB", Host.Managed(vessel).GetType().FullName);
        }

        [Fact]
        public void OvcInitBindsThisAndBaseToTheHostVessel()
        {
            Vessel2 shuttle = Host.Managed(InitVessel());
            Assert.Equal(hVessel, shuttle.This.Handle);
            Assert.Equal("PB-01", shuttle.This.Name);
            Assert.Equal(Vessel2Callback.SetClassCaps, shuttle.Base.CallbackSetting);
        }

        [Fact]
        public void SetClassCapsSetsUpTheShuttleAndTheRestGoToTheHostDefault()
        {
            IntPtr vessel = InitVessel();
            foreach (var step in Host.Session)
                Assert.Equal(step.Callback == Vessel2Callback.SetClassCaps, Host.Send(vessel, step));
            Vessel v = Host.Managed(vessel).This;
            // Mass 1250 is EmptyMass 500 plus the 750 of propellant that
            // CreatePropellantResource(750) fills in full.
            Assert.Equal(new[] { 3.5, 500, 750, 750, 1250, 0.7, 2.5 }, new[] { v.Size, v.EmptyMass, v.FuelMass, v.MaxFuelMass, v.Mass, v.WingAspect, v.WingEffectiveness });
            Assert.Equal(1u, v.PropellantCount);
        }

        [Fact]
        public void LiftCurveIsLinearBetweenTablePoints()
        {
            IntPtr vessel = InitVessel();
            double[] degrees = { -90, -15, -7.5, 0, 7.5, 15, 22.5, 30, 90 };
            double[] expected = { 0, -0.8, -0.4, 0, 0.4, 0.8, 0.4, 0, 0 };
            for (int i = 0; i < degrees.Length; i++)
                Assert.Equal(expected[i], Host.LiftCoefficient(vessel, degrees[i] * Math.PI / 180), 12);
        }

        [Fact]
        public void ANameWithNoAddOnFailsAsTheLoadDoes()
        {
            Assert.Throws<FileNotFoundException>(() => Host.Load("NoSuchAddOn"));
        }

        [Fact]
        public void OvcExitReleasesTheVessel()
        {
            // InitAndExit is not inlined, so no local in this frame holds the shuttle; after
            // ExitModule and a full collection it must be unreachable.
            WeakReference shuttle = InitAndExit();
            Host.Call(module, "ExitModule", new IntPtr(42));
            GC.Collect();
            GC.WaitForPendingFinalizers();
            Assert.False(shuttle.IsAlive);
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        WeakReference InitAndExit()
        {
            IntPtr vessel = InitVessel();
            WeakReference shuttle = new WeakReference(Host.Managed(vessel));
            Host.Call(module, "ovcExit", vessel);
            return shuttle;
        }
    }
}
