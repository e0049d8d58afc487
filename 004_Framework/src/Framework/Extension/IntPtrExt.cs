/*
 * Fills memory with one byte value through a method built at run time whose IL is a single initblk
 * instruction. The delegate for it is built on first use and kept in a static field. Every MemSet
 * overload reaches that delegate: UIntPtr addresses go through ToIntPtr and FillMemory, and byte
 * arrays are pinned only for the length of the call.
 */
namespace Framework.Extension
{
  using System;
  using System.Runtime.InteropServices;
  using System.Reflection.Emit;
  using System.Reflection;
  using System.Runtime.CompilerServices;

  public static class IntPtrExt
  {
    #region Private Methods

    /// <summary>
    /// Null until the first GetMemSetDelegate call, then reused for every later fill.
    /// </summary>
    private static Action<IntPtr, byte, int> memSetDelegate;

    [MethodImpl(MethodImplOptions.NoInlining), SpecialName]
    private static Action<IntPtr, byte, int> GetMemSetDelegate()
    {
      if (memSetDelegate == null)
      {
        // Passing true as the last argument lets the generated method skip JIT visibility checks.
        var method = new DynamicMethod(
        "MemSet", MethodAttributes.Static | MethodAttributes.FamANDAssem | 
        MethodAttributes.Family, CallingConventions.Standard, null,
        new Type[3] { typeof(IntPtr), typeof(byte), typeof(int) }, typeof(IntPtrExt), 
       true);

        var generator = method.GetILGenerator();
        // The initblk instruction pops address, value and byte count in this order, so the
        // arguments must be loaded as address, byte, length.
        generator.Emit(OpCodes.Ldarg_0);
        generator.Emit(OpCodes.Ldarg_1);
        generator.Emit(OpCodes.Ldarg_2);
        generator.Emit(OpCodes.Initblk);
        generator.Emit(OpCodes.Ret);

        memSetDelegate = (Action<IntPtr, byte, int>)method.CreateDelegate(
        typeof(Action<IntPtr, byte, int>));
      }

      return memSetDelegate;
    }

    #endregion

    [CLSCompliant(false), MethodImpl(MethodImplOptions.NoInlining)]
    public static void MemSet(this UIntPtr ptr, byte value, int length)
    {
      // The ulong-to-long cast keeps the same bit pattern, so an address above long.MaxValue
      // becomes a negative long but still names the same location.
      FillMemory(ToIntPtr((long)ptr.ToUInt64()), value, length);
    }

    [MethodImpl(MethodImplOptions.NoInlining)]
    public static void MemSet(this IntPtr ptr, byte value, int length)
    {
      GetMemSetDelegate()(ptr, value, length);
    }

    [MethodImpl(MethodImplOptions.NoInlining)]
    public static void MemSet(this byte[] array, byte value, int length)
    {
      // Pinning stops the GC from moving the array while its raw address is being written to.
      var gcHandle = PinObject(array, GCHandleType.Pinned);
      try
      {
        IntPtrExt.GetMemSetDelegate()(gcHandle.AddrOfPinnedObject(), value, length);
      }
      finally
      {
        gcHandle.Free();
      }
    }

    [MethodImpl(MethodImplOptions.NoInlining)]
    internal static IntPtr ToIntPtr(long value)
    {
      return (IntPtr)value;
    }

    [MethodImpl(MethodImplOptions.NoInlining)]
    internal static void FillMemory(IntPtr ptr, byte value, int length)
    {
      MemSet(ptr, value, length);
    }

    [MethodImpl(MethodImplOptions.NoInlining)]
    internal static bool AlwaysTrue()
    {
      return true;
    }

    [MethodImpl(MethodImplOptions.NoInlining)]
    internal static bool AlwaysFalse()
    {
      return false;
    }
    
    [MethodImpl(MethodImplOptions.NoInlining)]
    internal static GCHandle PinObject(object value, GCHandleType type)
    {
      return GCHandle.Alloc(value, type);
    }
  }
}
