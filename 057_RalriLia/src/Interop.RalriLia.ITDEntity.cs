/*
 * Gives .NET code a typed handle on a native COM group entity, which can take entities in, give
 * them up through extraction, and be opened and closed. Each call goes through the runtime's
 * interop layer to the native object, which holds all state.
 */
namespace RalriLia
{
  using System.Runtime.InteropServices;

  [System.Runtime.InteropServices.ComImportAttribute()]
  [System.Runtime.InteropServices.GuidAttribute("D3442085-C991-11D3-BDD6-00500400405B")]
  [System.Runtime.InteropServices.TypeLibTypeAttribute(((short)(4160)))]
  public interface ITDGroup : ITDEntity
  {
    [System.Runtime.InteropServices.DispIdAttribute(3)]
    [return: MarshalAs(UnmanagedType.Interface)]
    IObject Clone([MarshalAs(UnmanagedType.Interface)] [In] Document pDoc);

    [System.Runtime.InteropServices.DispIdAttribute(5)]
    [return: MarshalAs(UnmanagedType.IDispatch)]
    object get_SmartId([In, Optional, DefaultParameterValue(0)] int trick);

    [System.Runtime.InteropServices.DispIdAttribute(12)]
    void Update();

    [System.Runtime.InteropServices.DispIdAttribute(13)]
    void SetMove([MarshalAs(UnmanagedType.Interface)] [In] IMatrix motion);

    [System.Runtime.InteropServices.DispIdAttribute(14)]
    void Draw();

    [System.Runtime.InteropServices.DispIdAttribute(24)]
    bool isDeleted();

    /// <summary>
    /// pEnt is marshaled as a VARIANT, so the runtime wraps whatever object is passed;
    /// ExtractEntity takes its argument the same way.
    /// </summary>
    [System.Runtime.InteropServices.DispIdAttribute(44)]
    void AddEntity([MarshalAs(UnmanagedType.Struct)] [In] object pEnt);

    [System.Runtime.InteropServices.DispIdAttribute(45)]
    void ExtractEntity([MarshalAs(UnmanagedType.Struct)] [In] object pEnt);

    [System.Runtime.InteropServices.DispIdAttribute(46)]
    void Open();

    [System.Runtime.InteropServices.DispIdAttribute(47)]
    void Close();
  }
}
