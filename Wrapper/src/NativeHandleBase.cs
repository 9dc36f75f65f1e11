/// <summary>
/// Static helper that hands a target and source pointer pair to Module1.ue.
/// </summary>
internal struct NativeHandleBase
{
    public static unsafe void AssignFrom(NativeHandleBase* target, NativeHandleBase* source)
    {
        Module1.ue(target, source);
    }
}
