/*
 * Gives .NET code a typed handle on a native COM history event, through which its parameter
 * references are read and replaced and the event is activated, deactivated, deleted or undone.
 * Reference lists come back as SAFEARRAYs of IDispatch pointers, which the runtime turns into
 * System.Array objects holding ITDParRef elements. Single references are addressed by a
 * HistEvNType and an index. All state stays in the native object.
 */
namespace RalriLia
{
  using System;
  using System.Runtime.InteropServices;

  [System.Runtime.InteropServices.ComImportAttribute()]
  [System.Runtime.InteropServices.GuidAttribute("D3442081-C991-11D3-BDD6-00500400405B")]
  [System.Runtime.InteropServices.TypeLibTypeAttribute(((short)(4160)))]
  public interface ITDHEvent : IObject
  {
    [System.Runtime.InteropServices.DispIdAttribute(3)]
    [return: MarshalAs(UnmanagedType.Interface)]
    IObject Clone([MarshalAs(UnmanagedType.Interface)] [In] Document pDoc);

    [System.Runtime.InteropServices.DispIdAttribute(5)]
    [return: MarshalAs(UnmanagedType.IDispatch)]
    object get_SmartId([In, Optional, DefaultParameterValue(0)] int trick);

    /// <summary>
    /// The SAFEARRAY is copied into a new managed array on return, so writing into that array does
    /// not change the native event; mask chooses which references are included.
    /// </summary>
    [System.Runtime.InteropServices.DispIdAttribute(10)]
    [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ITDParRef))]
    System.Array get_ParamRefs([In] TD_GETREFS_ENUM mask);

    /// <summary>
    /// val_id and index together pick one reference; apply_ParamRef takes the same pair to set one.
    /// </summary>
    [System.Runtime.InteropServices.DispIdAttribute(11)]
    [return: MarshalAs(UnmanagedType.Interface)]
    ITDParRef get_ParamRef([In] HistEvNType val_id, [In] int index);

    [System.Runtime.InteropServices.DispIdAttribute(12)]
    [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ITDParRef))]
    System.Array get_ParamNRefs([In] HistEvNType val_id);

    /// <summary>
    /// Takes the new references as one ITDEnumRefsNtuple interface pointer rather than an array.
    /// </summary>
    [System.Runtime.InteropServices.DispIdAttribute(13)]
    void apply_ParamNRefs([MarshalAs(UnmanagedType.Interface)] [In] ITDEnumRefsNtuple newRefs);

    [System.Runtime.InteropServices.DispIdAttribute(14)]
    void apply_ParamRef([In] HistEvNType val_id, [In] int index, [MarshalAs(UnmanagedType.Interface)] [In] ITDParRef pVal);

    [System.Runtime.InteropServices.DispIdAttribute(17)]
    void Update();

    /// <summary>
    /// Activate and Deactivate return nothing; IsActive reports the resulting state.
    /// </summary>
    [System.Runtime.InteropServices.DispIdAttribute(18)]
    void Activate();

    [System.Runtime.InteropServices.DispIdAttribute(19)]
    void Deactivate();

    [System.Runtime.InteropServices.DispIdAttribute(20)]
    bool IsActive();

    [System.Runtime.InteropServices.DispIdAttribute(21)]
    bool isDeleted();

    [System.Runtime.InteropServices.DispIdAttribute(22)]
    bool isUndone();

    [System.Runtime.InteropServices.DispIdAttribute(24)]
    void HideUnhideDims([In] bool onoff);

    [System.Runtime.InteropServices.DispIdAttribute(25)]
    void startRedefine();

    [System.Runtime.InteropServices.DispIdAttribute(26)]
    void endRedefine();

    [System.Runtime.InteropServices.DispIdAttribute(29)]
    void Delete();

    [System.Runtime.InteropServices.DispIdAttribute(30)]
    void Undo();

    [System.Runtime.InteropServices.DispIdAttribute(31)]
    bool areDimsVisible();

    [System.Runtime.InteropServices.DispIdAttribute(32)]
    bool hasDeadParent();

    [System.Runtime.InteropServices.DispIdAttribute(33)]
    bool needsUpdate();

    [System.Runtime.InteropServices.DispIdAttribute(36)]
    void SetDeleted();
  }
}
