/*
 * Declares a hidden dual COM interface for resetting graph defaults and for getting or setting
 * whether an Excel server is visible.
 */
namespace Galvator.RdkPia
{
  using System;
  using System.Runtime.CompilerServices;
  using System.Runtime.InteropServices;
  
  
  [ComImport()]
  [Guid("9A5B23B7-6CA7-11D5-92DE-000102610604")]
  [TypeLibType(TypeLibTypeFlags.FHidden | TypeLibTypeFlags.FDual | TypeLibTypeFlags.FNonExtensible | TypeLibTypeFlags.FDispatchable)]
  public interface _RDKGraphDefaults
  {
    
    /// <summary>
    /// Members map to COM vtable slots in declaration order, so these entries must stay before the
    /// callable members.
    /// </summary>
    [SpecialName()]
    void _VtblGap8();

    [SpecialName()]
    void _VtblGap11();

    [SpecialName()]
    void _VtblGap52();

    [DispId(1610809354)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    void RevertToDefaultSettings();

    [SpecialName()]
    [DispId(1745027072)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    bool get_ExcelServerVisible();

    /// <summary>
    /// Shares the getter's dispatch id, so together they form one COM property.
    /// </summary>
    [SpecialName()]
    [DispId(1745027072)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    void set_ExcelServerVisible([In()] [Out()] ref bool p0);
  }
}
