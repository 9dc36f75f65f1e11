using Microsoft.VisualC;
using System.Runtime.CompilerServices;

[DebugInfoInPDB, MiscellaneousBits(64), NativeCppClass]
internal struct NativeHandleBase
{
    /// <summary>
    /// Native assignment helper; the copy is done by Module1.ue, and both pointers must point at
    /// live instances.
    /// </summary>
    [SpecialName]
    public static unsafe void AssignFrom(NativeHandleBase* target, NativeHandleBase* source)
    {
        Module1.ue(target, source);
    }
}
