// Stand-in for the host simulator's native types, which the wrapper reaches through pointers.
// Plain data only; they live in namespace Orbiter so that no add-on sees them in its global scope.
using System;
using Orbiter.Interfaces;

namespace Orbiter
{
    /// <summary>
    /// The vessel API's interface onto a host vessel object, hObj.
    /// </summary>
    public struct VESSEL { public IntPtr hObj; }

    /// <summary>
    /// The object the host holds for a managed vessel: its VESSEL part first, the callbacks it
    /// requested, the managed vessel and the lift coefficient function that the host calls.
    /// </summary>
    public struct Vessel2 { public VESSEL vessel; public Vessel2Callback callbacks; public IntPtr managed, lift; }

    public struct MGROUP_TRANSFORM { public int mesh; }
    internal struct MGROUP_ROTATION { public MGROUP_TRANSFORM transform; public float angle; }
    internal struct VECTOR3 { public double x, y, z; }
    internal struct ATMCONST { public double p0, RD, RDV, lapserate, T0, altlimit, gamma, R, k; public VECTOR3 C0; }
    internal struct PARTICLESTREAMSPEC { public double srcsize, srcrate, lifetime; }
    internal struct BEACONLIGHTSPEC { }
    internal struct PROPELLANT { public double maxmass, mass, efficiency, flowrate; }
    internal unsafe struct PSTREAM { public void* thruster; public PARTICLESTREAMSPEC* spec; public double* level; }
    internal unsafe struct ANIMATIONCOMP { public double state0, state1; public MGROUP_TRANSFORM* trans; public void* parent; }
    internal unsafe struct SURFACE { public int width, height; public uint* pixels; }
}
