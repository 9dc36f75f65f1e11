using System;
using System.Runtime.InteropServices;

namespace Orbiter.Wrapper
{
    public partial class Vessel
    {
        /// <summary>
        /// Creates the native Vessel2 that the host holds for vessel2, binds This and Base to it and
        /// hands the lift coefficient to the host; the returned handle is what ovcInit gives back.
        /// </summary>
        unsafe public static IntPtr Init(IntPtr vessel, int flightModel, Orbiter.Interfaces.Vessel2 vessel2) {
            Vessel2* native = Module1.NewVessel2(vessel.ToPointer(), flightModel, vessel2);
            Vessel me = new Vessel((VESSEL*)native);
            vessel2.This = me;
            vessel2.Base = new Vessel2Base(native);
            // Kept here so the delegate lives as long as the host may call it.
            me.liftCoefficientDelegate = vessel2.LiftCoefficient;
            Module1.SetLiftCoefficient(native, me.liftCoefficientDelegate);
            return new IntPtr(native);
        }
        unsafe public static void Exit(IntPtr vessel) {
            Vessel2* native = (Vessel2*)vessel.ToPointer();
            Module1.Managed(native).DisposeThis();
            Module1.DeleteVessel2(native);
        }
        unsafe public virtual uint AddMesh(IntPtr mesh, Orbiter.Interfaces.Vector3 offset) {
            VECTOR3 ofs = new VECTOR3 { x = offset.X, y = offset.Y, z = offset.Z };
            return Module1.AddMesh(vessel, mesh.ToPointer(), &ofs);
        }
        /// <summary>
        /// The ANSI copy of name is freed right after the native call, as in OAPI.LoadMeshGlobal.
        /// </summary>
        unsafe public virtual uint AddMesh(string name, Orbiter.Interfaces.Vector3 offset) {
            VECTOR3 ofs = new VECTOR3 { x = offset.X, y = offset.Y, z = offset.Z };
            IntPtr cname = Marshal.StringToHGlobalAnsi(name);
            uint result = Module1.AddMesh(vessel, (sbyte*)cname, &ofs);
            Marshal.FreeHGlobal(cname);
            return result;
        }
    }
}
