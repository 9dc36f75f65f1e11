using System;
using System.Runtime.InteropServices;

namespace Orbiter.Interfaces
{
    public struct Vector3
    {
        public double X, Y, Z;
        public Vector3(double x, double y, double z) { X = x; Y = y; Z = z; }
    }

    /// <summary>
    /// Drag coefficients in the positive and negative z direction and in x and y.
    /// </summary>
    public struct CW
    {
        public double ZPositive, ZNegative, X, Y;
        public CW(double zPositive, double zNegative, double x, double y) { ZPositive = zPositive; ZNegative = zNegative; X = x; Y = y; }
    }

    public struct AtmosphereConstants
    {
        public readonly double P0, RD, RDV, LapseRate, T0, AltLimit, Gamma, R, K;
        public readonly Vector3 C0;
        public AtmosphereConstants(double p0, double rd, double rdv, double lapseRate, double t0, double altLimit, double gamma, double r, double k, Vector3 c0)
        {
            P0 = p0; RD = rd; RDV = rdv; LapseRate = lapseRate; T0 = t0; AltLimit = altLimit; Gamma = gamma; R = r; K = k; C0 = c0;
        }
    }

    /// <summary>
    /// Copied into the host's 120-byte stream spec, so it must marshal within 120 bytes.
    /// </summary>
    [StructLayout(LayoutKind.Sequential)]
    public struct ParticleStreamSpecification
    {
        public double SourceSize, SourceRate, Lifetime;
    }

    /// <summary>
    /// Numbered as the host numbers its attitude modes.
    /// </summary>
    public enum AttitudeMode { Disabled, Rotation, Translation }

    /// <summary>
    /// An unmanaged double whose address is Native; it is never freed, so the host may keep it.
    /// </summary>
    public class DoublePointer
    {
        public IntPtr Native { get; } = Marshal.AllocHGlobal(sizeof(double));
    }

    /// <summary>
    /// A beacon specification in native memory that the caller hands in and keeps allocated.
    /// </summary>
    public class BeaconLightSpecification
    {
        public IntPtr Native { get; set; }
    }

    public interface MeshGroupTransformation
    {
        int Mesh { get; set; }
        IntPtr Native { get; }
    }

    public interface MeshGroupRotation : MeshGroupTransformation
    {
        float Angle { get; set; }
    }

    public class HudPaintSpecification { }

    public class VesselStatus2 { }
}
