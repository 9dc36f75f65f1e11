/*
 * Managed views over a native mesh-group transform: the base class keeps the pointer given to
 * SetNative, and the rotation subclass reinterprets that same pointer to reach its angle.
 */
using System;
using Orbiter.Interfaces;

namespace Orbiter.Wrapper
{
    public class MeshGroupTransformation : Orbiter.Interfaces.MeshGroupTransformation
    {
        unsafe private MGROUP_TRANSFORM* native; 

        public unsafe virtual int Mesh {
            get { return native->mesh; }
            set { native->mesh = value; }
        }
        public unsafe virtual IntPtr Native {
            get { return new IntPtr(native); }
        }
    
        /// <summary>
        /// Must run before Mesh or Angle is used; until then the pointer is null and Native yields
        /// IntPtr.Zero.
        /// </summary>
        unsafe protected void SetNative(MGROUP_TRANSFORM* value) {
            native = value;
        }
    }
    public class MeshGroupRotation : MeshGroupTransformation, Orbiter.Interfaces.MeshGroupRotation {	
	    public unsafe virtual float Angle {
            get { return ((MGROUP_ROTATION*)Native)->angle; } 
            set { ((MGROUP_ROTATION*)Native)->angle = value; }
	    }
    }
}
