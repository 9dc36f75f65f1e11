/// <summary>
/// Static helper that hands a target and source pointer pair to Module1.uy.
/// </summary>
internal struct NativeBufferRef
{
    public static unsafe void AssignRange(NativeBufferRef* target, NativeBufferRef* source)
    {
        Module1.uy(target, source);
    }
}
