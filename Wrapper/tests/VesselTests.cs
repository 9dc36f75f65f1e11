using System;
using System.Runtime.InteropServices;
using Orbiter.Interfaces;
using Xunit;

namespace Orbiter.Wrapper.Tests
{
    /// <summary>
    /// Each job of the wrapper, as a vessel class reaches it through This, on a vessel made in the
    /// host's native stand-in.
    /// </summary>
    public unsafe class VesselTests
    {
        /// <summary>
        /// A vessel class with no behaviour of its own beyond choosing which callbacks it wants.
        /// </summary>
        class Shuttle : Vessel2Base
        {
            public Shuttle() : base(null) { }
            /// <summary>
            /// A setting of 0 requests no callback, so Module1.Receiver, given this vessel's native
            /// Vessel2, would pick Base for every one.
            /// </summary>
            public override Vessel2Callback CallbackSetting => 0;
        }

        class Rotation : MeshGroupRotation
        {
            /// <summary>
            /// SetNative is reached through a subclass so a test can point a MeshGroupRotation at
            /// native memory it allocated itself; the pointer is cast to the MGROUP_TRANSFORM* form
            /// that SetNative takes.
            /// </summary>
            public Rotation(MGROUP_ROTATION* native) { SetNative((MGROUP_TRANSFORM*)native); }
        }

        static Shuttle NewShuttle()
        {
            Shuttle shuttle = new Shuttle();
            // Module1.CreateVessel makes the host record named GL-01 of class DeltaGlider, and
            // Init binds the shuttle to it with flight model 2, which Identity reads back.
            Vessel.Init(Module1.CreateVessel("GL-01", "DeltaGlider"), 2, shuttle);
            return shuttle;
        }

        static Interfaces.Vessel NewVessel() => NewShuttle().This;

        [Fact]
        public void Identity()
        {
            Interfaces.Vessel v = NewVessel();
            // Handle is the host vessel handle; Module1.Host turns it back into the HostVessel,
            // whose Name is an ANSI string in native memory.
            Assert.Equal("GL-01", Marshal.PtrToStringAnsi(Module1.Host(v.Handle).Name));
            Assert.Equal("GL-01", v.Name);
            Assert.Equal("DeltaGlider", v.ClassName);
            Assert.Equal(2, v.FlightModel);
            // The damage model is written on the host side directly and then read through the
            // wrapper.
            Module1.Host(v.Handle).Values["damageModel"] = 1;
            Assert.Equal(1, v.DamageModel);
            // Focus starts false because the host has no focus entry yet and its Get gives 0 for a
            // missing key.
            Assert.False(v.FocusEnabled);
            v.FocusEnabled = true;
            Assert.True(v.FocusEnabled);
        }

        [Fact]
        public void Vessel2BaseSendsEachCallbackToTheHostDefault()
        {
            Shuttle shuttle = NewShuttle();
            // Each Session step calls its callback on Base, the host default, and each default ORs
            // its own bit into DefaultsRan.
            foreach (var step in Host.Session) step.Send(shuttle.Base);
            // 0xFFFFFFF has 28 one bits, one per Session entry, so it matches only if all 28
            // callbacks ran and each is a distinct bit among the low 28.
            Assert.Equal((Vessel2Callback)0xFFFFFFF, Module1.Host(shuttle.This.Handle).DefaultsRan);
        }

        [Fact]
        public void SizeAndVisibility()
        {
            Interfaces.Vessel v = NewVessel();
            v.Size = 3.5;
            v.ClipRadius = 12;
            Assert.Equal(3.5, v.Size);
            Assert.Equal(12, v.ClipRadius);
            var values = Module1.Host(v.Handle).Values;
            v.SetVisibilityLimit(1e-3, 2e-3);
            Assert.Equal(2e-3, values["spotlimit"]);
            // With one argument the host's spot limit becomes -1, as the next assertion expects.
            v.SetVisibilityLimit(5e-4);
            Assert.Equal(5e-4, values["vislimit"]);
            Assert.Equal(-1, values["spotlimit"]);
        }

        [Fact]
        public void MassAndPropellant()
        {
            Interfaces.Vessel v = NewVessel();
            v.EmptyMass = 500;
            // main has capacity 750 kg holding 300 at efficiency 0.9; full has capacity 100 with
            // no mass given, which the test expects to be full; rcs has capacity 50 holding 20.
            IntPtr main = v.CreatePropellantResource(750, 300, 0.9), full = v.CreatePropellantResource(100), rcs = v.CreatePropellantResource(50, 20);
            Assert.Equal(100, v.GetPropellantMass(full));
            Assert.Equal(1, v.GetPropellantEfficiency(full));
            Assert.Equal(1, v.GetPropellantEfficiency(rcs));
            Assert.Equal(3u, v.PropellantCount);
            // Indices follow creation order, so rcs, the third, is index 2.
            Assert.Equal(rcs, v.GetPropellantHandleByIndex(2));
            // Total propellant is 300 + 100 + 20 = 420 kg, and Mass adds the 500 kg empty mass for
            // 920.
            Assert.Equal(420, v.TotalPropellantMass);
            Assert.Equal(920, v.Mass);
            v.SetPropellantMass(main, 400);
            v.SetPropellantMaxMass(main, 800);
            v.SetPropellantEfficiency(main, 0.8);
            Assert.Equal(400, v.GetPropellantMass(main));
            Assert.Equal(800, v.GetPropellantMaxMass(main));
            Assert.Equal(0.8, v.GetPropellantEfficiency(main));
            // Fuel calls act on the default resource; none is set yet, so the host reports 0.
            Assert.Equal(0, v.FuelMass);
            v.SetDefaultPropellantResource(main);
            // With main as default, FuelMass and MaxFuelMass write main's mass and capacity, as
            // the next assertion shows.
            v.FuelMass = 350;
            v.MaxFuelMass = 900;
            Assert.Equal(350, v.GetPropellantMass(main));
            Assert.Equal(900, v.MaxFuelMass);
            Assert.Equal(0, v.FuelRate + v.GetPropellantFlowrate(rcs) + v.TotalPropellantFlowrate + v.ISP);
            // Clearing frees every resource and drops the default, so count and fuel fall to 0 and
            // Mass is back to the empty 500 kg.
            v.ClearPropellantResources();
            Assert.Equal(0u, v.PropellantCount);
            Assert.Equal(0, v.FuelMass);
            Assert.Equal(500, v.Mass);
        }

        [Fact]
        public void Aerodynamics()
        {
            Interfaces.Vessel v = NewVessel();
            var host = Module1.Host(v.Handle);
            // The four coefficients reach the host's z-positive, z-negative, x and y keys in
            // constructor order.
            v.CW = new CW(0.09, 0.1, 2, 1.4);
            Assert.Equal(new[] { 0.09, 0.1, 2, 1.4 }, new[] { host.Values["cwZPositive"], host.Values["cwZNegative"], host.Values["cwX"], host.Values["cwY"] });
            v.WingAspect = 0.7;
            v.WingEffectiveness = 2.5;
            v.PitchMomentScale = 1e-4;
            v.BankMomentScale = 2e-4;
            v.TrimScale = 0.05;
            v.GravityGradientDamping = 20;
            Assert.Equal(new[] { 0.7, 2.5, 1e-4, 2e-4, 0.05, 20 }, new[] { v.WingAspect, v.WingEffectiveness, v.PitchMomentScale, v.BankMomentScale, v.TrimScale, v.GravityGradientDamping });
            string[] keys = { "drag", "lift", "atmTemperature", "atmDensity", "atmPressure", "dynPressure", "machNumber" };
            // Each host key gets a distinct value from 1 to 7, so the assertion below shows which
            // key each getter reads.
            for (int i = 0; i < keys.Length; i++) host.Values[keys[i]] = i + 1;
            // An arbitrary handle value; the host only stores and returns it.
            host.Atmosphere = new IntPtr(3);
            Assert.Equal(new double[] { 1, 2, 3, 4, 5, 6, 7 }, new[] { v.Drag, v.Lift, v.AtmosphereTemperature, v.AtmosphereDensity, v.AtmospherePressure, v.DynamicPressure, v.MachNumber });
            Assert.Equal(new IntPtr(3), v.AtmosphereReference);
        }

        [Fact]
        public void GravityGradientDampingNeedsExtendedMasses()
        {
            Interfaces.Vessel v = NewVessel();
            // The switch is static on Module1 and shared by every test, so the finally block turns
            // it back on.
            Module1.ExtendedMasses = false;
            try
            {
                // With extended masses off, the host setter returns false without storing; the
                // test expects the wrapper to throw AccessViolationException, and the value stays
                // 0.
                Assert.Throws<AccessViolationException>(() => v.GravityGradientDamping = 5);
                Assert.Equal(0, v.GravityGradientDamping);
            }
            finally { Module1.ExtendedMasses = true; }
        }

        [Fact]
        public void ThrustersAndExhaust()
        {
            Interfaces.Vessel v = NewVessel();
            // Arbitrary handle values: the host uses them only as keys and stored values.
            IntPtr thruster = new IntPtr(7), texture = new IntPtr(9);
            v.SetThrusterLevel(thruster, 0.5);
            Assert.Equal(0.5, v.GetThrusterLevel(thruster));
            // Each AddExhaust appends to the host's list and returns its index, so the four calls
            // give 0 to 3 whichever overload is used.
            Assert.Equal(0u, v.AddExhaust(thruster, 8, 1, 2));
            Assert.Equal(1u, v.AddExhaust(thruster, 8, 1, 2, texture));
            Assert.Equal(2u, v.AddExhaust(thruster, 8, 1));
            Assert.Equal(3u, v.AddExhaust(thruster, 8, 1, texture));
            var exhausts = Module1.Host(v.Handle).Exhausts;
            Assert.Equal((thruster, 8.0, 1.0, 2.0, texture), exhausts[1]);
            // An exhaust added without length offset or texture is stored with offset 0 and a zero
            // texture.
            Assert.Equal((thruster, 8.0, 1.0, 0.0, IntPtr.Zero), exhausts[2]);
            // AddExhaustStream returns the host's PSTREAM; without a specification its spec
            // pointer stays null.
            PSTREAM* plain = (PSTREAM*)v.AddExhaustStream(thruster);
            PSTREAM* spec = (PSTREAM*)v.AddExhaustStream(thruster, new ParticleStreamSpecification { SourceSize = 2, SourceRate = 20, Lifetime = 3 });
            Assert.True(plain->spec == null && plain->thruster == thruster.ToPointer());
            Assert.Equal(20, spec->spec->srcrate);
            Assert.Equal(3, spec->spec->lifetime);
        }

        [Fact]
        public void GroundAndEquipment()
        {
            Interfaces.Vessel v = NewVessel();
            var host = Module1.Host(v.Handle);
            // These settings land under separate host keys, checked together below; true and
            // AttitudeMode.Rotation both arrive as 1.
            v.SetSurfaceFrictionCoefficients(0.1, 0.5);
            v.MaxWheelbrakeForce = 2e5;
            v.InitNavRadios(4);
            v.IsTransponderEnabled = true;
            v.AttitudeMode = AttitudeMode.Rotation;
            Assert.Equal(new[] { 0.1, 0.5, 2e5, 4, 1, 1 }, new[] { host.Values["frictionLongitudinal"], host.Values["frictionLatitudinal"], host.Values["maxWheelbrakeForce"], host.Values["navRadios"], host.Values["transponder"], host.Values["attitudeMode"] });
            // The one-argument call leaves the left wheel at 1, the next sets only the right wheel
            // to 0.4, and wheel 0 reads their mean, (1 + 0.4) / 2 = 0.7.
            v.SetWheelbrakeLevel(1);
            v.SetWheelbrakeLevel(0.4, 2);
            Assert.Equal(new[] { 1, 0.4, 0.7 }, new[] { v.GetWheelbrakeLevel(1), v.GetWheelbrakeLevel(2), v.GetWheelbrakeLevel(0) });
            v.SetWheelbrakeLevel(0.2, 1, false);
            Assert.Equal(0.2, v.GetWheelbrakeLevel(1));

            IntPtr mesh = OAPI.LoadMeshGlobal("ShuttleA");
            // By-name and by-handle additions share one host list, so their indices run 0 to 3.
            Assert.Equal(0u, v.AddMesh("ShuttlePB"));
            Assert.Equal(1u, v.AddMesh("ShuttlePB", new Vector3(0, 1, 2)));
            Assert.Equal(2u, v.AddMesh(mesh));
            Assert.Equal(3u, v.AddMesh(mesh, new Vector3(0, 0, -3)));
            // A by-name mesh keeps its name, a by-handle mesh its handle, and each keeps its
            // offset.
            Assert.Equal("ShuttlePB", host.Meshes[1].Name);
            Assert.Equal(2, host.Meshes[1].Offset.z);
            Assert.Equal(mesh, host.Meshes[3].Handle);
            Assert.Equal(-3, host.Meshes[3].Offset.z);
            // The host keeps the mode as a ushort, so -1 is expected to arrive as 65535.
            v.SetMeshVisibilityMode(1, -1);
            Assert.Equal(65535, host.MeshVisibility[1]);
            // An 8-byte native block stands for the beacon; the host keeps the pointer it
            // receives, which must equal Native.
            BeaconLightSpecification beacon = new BeaconLightSpecification { Native = Marshal.AllocHGlobal(8) };
            v.AddBeacon(beacon);
            Assert.Equal(beacon.Native, host.Beacons[0]);
        }

        [Fact]
        public void Animation()
        {
            Interfaces.Vessel v = NewVessel();
            // The native rotation is allocated here, and Rotation writes Mesh and Angle straight
            // into it.
            MGROUP_ROTATION* native = (MGROUP_ROTATION*)Marshal.AllocHGlobal(sizeof(MGROUP_ROTATION));
            Rotation rotation = new Rotation(native) { Mesh = 2, Angle = 1.5f };
            Assert.Equal(2, native->transform.mesh);
            Assert.Equal(1.5f, native->angle);
            // The first animation on this vessel gets index 0 and initial state 0.5.
            uint animation = v.CreateAnimation(0.5);
            // Without a parent argument the component's parent is null; the second call passes the
            // first's pointer, so the host records the hierarchy.
            IntPtr parent = v.AddAnimationComponent(animation, 0, 1, rotation);
            ANIMATIONCOMP* child = (ANIMATIONCOMP*)v.AddAnimationComponent(animation, 0.5, 1, rotation, parent);
            Assert.True(((ANIMATIONCOMP*)parent)->parent == null && child->parent == parent.ToPointer());
            Assert.True(child->trans == native);
            var kept = Module1.Host(v.Handle).Animations[(int)animation];
            Assert.Equal(0.5, kept.State);
            Assert.Equal(2, kept.Components.Count);
        }

        [Fact]
        public void SimulationWide()
        {
            // These clocks are static host fields that the OAPI getters read back unchanged.
            Module1.SimTime = 1; Module1.SimStep = 2; Module1.SysTime = 3; Module1.SysStep = 4;
            Module1.SimMJD = 5; Module1.SysMJD = 6; Module1.FrameRate = 7;
            Assert.Equal(new double[] { 1, 2, 3, 4, 5, 6, 7 }, new[] { OAPI.SimTime, OAPI.SimStep, OAPI.SysTime, OAPI.SysStep, OAPI.SimMJD, OAPI.SysMJD, OAPI.FrameRate });
            OAPI.TimeAcceleration = 10;
            // Pause is shared host state, so it is set back to false after the check.
            OAPI.Pause = true;
            Assert.Equal(10, OAPI.TimeAcceleration);
            Assert.True(OAPI.Pause);
            OAPI.Pause = false;

            // CreatePlanet copies the constants into native memory and returns a small handle, the
            // planet count plus one.
            IntPtr earth = Module1.CreatePlanet(new ATMCONST { p0 = 101325, RD = 1, RDV = 2, lapserate = 3, T0 = 288, altlimit = 2e5, gamma = 1.4, R = 286.91, k = 5, C0 = new VECTOR3 { z = 6 } });
            AtmosphereConstants atm = OAPI.GetPlanetAtmConstants(earth).Value;
            Assert.Equal(new[] { 101325, 1, 2, 3, 288, 2e5, 1.4, 286.91, 5, 6 }, new[] { atm.P0, atm.RD, atm.RDV, atm.LapseRate, atm.T0, atm.AltLimit, atm.Gamma, atm.R, atm.K, atm.C0.Z });
            // -1 is never issued as a planet handle, so the lookup finds nothing and gives null.
            Assert.Null(OAPI.GetPlanetAtmConstants(new IntPtr(-1)));

            // Induced drag cl²/(π·A·e) with cl 0.5, A 4 and e 0.5 gives 0.25 / (2π), checked to 12
            // digits.
            Assert.Equal(0.25 / (Math.PI * 4 * 0.5), OAPI.GetInducedDrag(0.5, 4, 0.5), 12);
            // With mach limits 1, 2, 3 and maximum 1: mach 0.5 is below 1, so 0; 1.5 gives (1.5 -
            // 1) / (2 - 1) = 0.5; 2 and 2.5 are on the plateau, 1; 4 gives sqrt((9 - 1) / (16 -
            // 1)) = sqrt(8/15).
            Assert.Equal(new[] { 0, 0.5, 1, 1, Math.Sqrt(8.0 / 15) }, new[] { OAPI.GetWaveDrag(0.5, 1, 2, 3, 1), OAPI.GetWaveDrag(1.5, 1, 2, 3, 1), OAPI.GetWaveDrag(2, 1, 2, 3, 1), OAPI.GetWaveDrag(2.5, 1, 2, 3, 1), OAPI.GetWaveDrag(4, 1, 2, 3, 1) });

            // Global meshes are cached by name: the same name gives the same handle, another name
            // a new one.
            IntPtr mesh = OAPI.LoadMeshGlobal("Carina");
            Assert.Equal(mesh, OAPI.LoadMeshGlobal("Carina"));
            Assert.NotEqual(mesh, OAPI.LoadMeshGlobal("Atlantis"));
            // Texture handles are cached per mesh and index.
            Assert.Equal(OAPI.GetTextureHandle(mesh, 1), OAPI.GetTextureHandle(mesh, 1));
            Assert.NotEqual(OAPI.GetTextureHandle(mesh, 1), OAPI.GetTextureHandle(mesh, 2));

            // Surfaces start zeroed; source is 2 by 1 and both targets 3 by 1.
            IntPtr source = OAPI.CreateTextureSurface(2, 1), keyed = OAPI.CreateTextureSurface(3, 1), plain = OAPI.CreateTextureSurface(3, 1);
            ((SURFACE*)source)->pixels[0] = 5;
            ((SURFACE*)source)->pixels[1] = 7;
            // Copying source pixels 5 and 7 to x 1 gives 0, 5, 7; with colour key 5 the 5 is
            // skipped, giving 0, 0, 7.
            OAPI.Blt(plain, source, 1, 0, 0, 0, 2, 1);
            OAPI.Blt(keyed, source, 1, 0, 0, 0, 2, 1, 5);
            Assert.Equal(new uint[] { 0, 5, 7, 0, 0, 7 }, new[] { ((SURFACE*)plain)->pixels[0], ((SURFACE*)plain)->pixels[1], ((SURFACE*)plain)->pixels[2], ((SURFACE*)keyed)->pixels[0], ((SURFACE*)keyed)->pixels[1], ((SURFACE*)keyed)->pixels[2] });

            IntPtr stream = NewVessel().AddExhaustStream(new IntPtr(7));
            DoublePointer level = new DoublePointer();
            // The host stores the DoublePointer's native address as the stream's level pointer,
            // which the assertion compares.
            OAPI.ParticleSetLevelReference(stream, level);
            Assert.True(((PSTREAM*)stream)->level == (double*)level.Native);
        }
    }
}
