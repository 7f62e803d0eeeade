/*
 * Declares COM interop interfaces through which managed code calls a native object model: listener
 * registration, components and their definitions, curves, specific curve kinds, and datum axis and
 * plane settings. No code or state lives here; every method is InternalCall, so the runtime
 * supplies the body and forwards each call to the native object behind a runtime callable wrapper
 * (RCW). Early-bound calls go through the vtable in declaration order, and late-bound calls go
 * through IDispatch by DispId. The curve-kind interfaces do not derive from ITDCurve, so a caller
 * reaches them by casting the same RCW; the runtime then issues QueryInterface with the target
 * GUID and throws InvalidCastException if the native object refuses. Native methods return an
 * HRESULT, and a failing HRESULT is thrown as an exception rather than returned.
 */
namespace RalriLia {
    using System;
    using System.Runtime.InteropServices;
    
    
    /// <summary>
    /// The GUID is the interface ID sent to QueryInterface when an object is cast to this type, so
    /// it must match the native definition exactly. TypeLibType 4160 is 0x1000 plus 0x40, the
    /// Dispatchable and Dual flags of TypeLibTypeFlags. With no InterfaceType attribute, a
    /// ComImport interface is treated as dual.
    /// </summary>
    [System.Runtime.InteropServices.GuidAttribute("9EAB1473-FE77-11D4-9601-00D0B7291B16")]
    [System.Runtime.InteropServices.TypeLibType(((short)(4160)))]
    [System.Runtime.InteropServices.ComImport()]
    public interface ITDCommandResource {
        
        /// <summary>
        /// pHandler crosses as a raw IUnknown pointer, while pSource is marshalled as IDispatch.
        /// The int result is the native retval, and RemoveListener is the member here that takes an
        /// int back, under the name cookie. Because failures arrive as exceptions, no sentinel
        /// value is returned on error.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(1)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        int AddListener([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.IUnknown)] object pHandler, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string bType, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.IDispatch)] object pSource, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string bSourceName);
        
        /// <summary>
        /// Sends the int to the native side and gets nothing back, so a failure shows up only as an
        /// exception raised from the HRESULT.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(2)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void RemoveListener([System.Runtime.InteropServices.InAttribute()] int cookie);
        
        /// <summary>
        /// The position is forwarded as a plain int with no check on this side, so its valid range
        /// is whatever the native method accepts. The result is a dispatch object that callers use
        /// late-bound unless they cast it.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(8)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.IDispatch)]
        object MakeOptionsIntEl([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.IDispatch)] object pParent, [System.Runtime.InteropServices.InAttribute()] int inPosition);
        
        /// <summary>
        /// A bool on a COM interface method crosses as a VARIANT_BOOL by default, where -1 becomes
        /// true and 0 becomes false.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(10)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        bool CheckHistory();
    }

    /// <summary>
    /// ITDEntity is listed as the base, but for a ComImport interface the runtime builds the vtable
    /// only from the members declared in this body, in order. That is why Clone and get_SmartId
    /// appear here. Moving, adding or removing a member shifts every later slot, and early-bound
    /// calls would then reach the wrong native method.
    /// </summary>
    [System.Runtime.InteropServices.GuidAttribute("D3442077-C991-11D3-BDD6-00500400405B")]
    [System.Runtime.InteropServices.TypeLibType(((short)(4160)))]
    [System.Runtime.InteropServices.ComImport()]
    public interface ITDComponent : ITDEntity {
        
        /// <summary>
        /// ITDComponent, ITDComponentDef and ITDCurve all give Clone DispId 3, so a late-bound
        /// caller uses the same id on each. The Document argument and the IObject result both pass
        /// as interface pointers.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(3)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
        IObject Clone([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] Document pDoc);
        
        /// <summary>
        /// Declared as a method, so C# calls it with parentheses. The default trick = 0 lets
        /// get_SmartId() send 0. C# compiles that default into each calling site, so changing it
        /// here affects only callers that are rebuilt afterwards.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(5)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.IDispatch)]
        object get_SmartId([System.Runtime.InteropServices.InAttribute()] int trick = 0);
        
        /// <summary>
        /// Takes no arguments and returns nothing; its only effect is on the native object.
        /// ITDCurve declares the same member with the same DispId 12.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(12)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void Update();
        
        /// <summary>
        /// The IMatrix is passed as an interface pointer, so the native side receives the caller's
        /// object rather than a managed copy.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(13)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void SetMove([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] IMatrix motion);
        
        /// <summary>
        /// Shares DispId 14 with ITDCurve.Draw; the only effect is on the native side.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(14)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void Draw();
        
        /// <summary>
        /// Shares DispId 24 with ITDCurve.isDeleted. A native -1 reads as true and 0 as false.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(24)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        bool isDeleted();
        
        /// <summary>
        /// The bool is forwarded as a VARIANT_BOOL, and how it changes the returned IMatrix is
        /// decided natively. The result is a native object reached through its RCW.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(41)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
        IMatrix GetTransformation([System.Runtime.InteropServices.InAttribute()] bool absolute);
        
        /// <summary>
        /// bKeepMating defaults to true, so Replace(path) sends true; a caller must pass false
        /// explicitly to change that. The filename goes as a BSTR, and a null string arrives as a
        /// null BSTR.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(43)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void Replace([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string filename, [System.Runtime.InteropServices.InAttribute()] bool bKeepMating = true);
        
        /// <summary>
        /// Takes no arguments and returns nothing. Like every method here, a native failure
        /// surfaces as an exception.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(45)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void Unlink();
    }

    /// <summary>
    /// As with ITDComponent, only the members declared here occupy this vtable. DispIds are scoped
    /// to each interface, so DispId 12 here names GetLoadedAndVar, while on ITDComponent it names
    /// Update.
    /// </summary>
    [System.Runtime.InteropServices.GuidAttribute("D3442079-C991-11D3-BDD6-00500400405B")]
    [System.Runtime.InteropServices.TypeLibType(((short)(4160)))]
    [System.Runtime.InteropServices.ComImport()]
    public interface ITDComponentDef : IObject {
        
        /// <summary>
        /// Same DispId 3 and signature as the Clone on ITDComponent and ITDCurve, but reached
        /// through this interface's own vtable slot.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(3)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
        IObject Clone([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] Document pDoc);
        
        /// <summary>
        /// Calling get_SmartId() sends trick as 0, just as on the other interfaces that declare it.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(5)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.IDispatch)]
        object get_SmartId([System.Runtime.InteropServices.InAttribute()] int trick = 0);
        
        /// <summary>
        /// Unload and Reload take no arguments and return nothing, so any change they make is
        /// visible only through later calls on the native object.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(10)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void Unload();
        
        [System.Runtime.InteropServices.DispIdAttribute(11)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void Reload();
        
        /// <summary>
        /// Both results come back through out parameters rather than a return value, so a C# caller
        /// writes GetLoadedAndVar(out bool loaded, out bool isVar). Each value crosses as a
        /// VARIANT_BOOL.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(12)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void GetLoadedAndVar([System.Runtime.InteropServices.OutAttribute()] out bool pLoaded, [System.Runtime.InteropServices.OutAttribute()] out bool pVar);
        
        /// <summary>
        /// The returned BSTR is converted to a managed string and then freed by the marshaler, so
        /// the caller owns only the managed copy. alwaysAbsolute is forwarded as a flag, and the
        /// native method decides the form of the path.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(13)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
        string get_CompFilePath([System.Runtime.InteropServices.InAttribute()] bool alwaysAbsolute);
        
        /// <summary>
        /// Takes no arguments and returns nothing; any effect is entirely on the native side.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(15)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void SetCurrent();
        
        /// <summary>
        /// TypeLibFunc 64 is the FHidden flag of TypeLibFuncFlags, which hides the member from type
        /// browsers but leaves it callable. This bool has no InAttribute, but a by-value parameter
        /// is marshalled in only either way.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(16)]
        [System.Runtime.InteropServices.TypeLibFuncAttribute(((short)(64)))]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void SetEditStatus(bool active);
        
        /// <summary>
        /// Both arguments are in-only, so nothing the native side does to the string is copied back
        /// to the caller.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(22)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void SetActiveLightComp([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string val, [System.Runtime.InteropServices.InAttribute()] bool recursive);
        
        /// <summary>
        /// Passes a single BSTR file name; a null string arrives on the native side as a null BSTR.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(26)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void MakeXRef([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string bFileName);
        
        /// <summary>
        /// Like MakeXRef, this takes one in-only BSTR and returns nothing, so the only way to see
        /// the result is through another call such as get_CompFilePath.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(28)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void SetPathName([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string pPath);
        
        /// <summary>
        /// Takes no arguments and returns nothing; it is the last slot of this vtable, so any new
        /// member must go after it to keep existing slots stable.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(29)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void SetModified();
    }

    /// <summary>
    /// Declares members with the same DispIds as ITDComponent (3, 5, 12, 13, 14 and 24) plus
    /// parametric curve queries from DispId 50 upward. The curve-kind interfaces below are separate
    /// COM interfaces that a caller reaches by casting the same object, not by inheritance from
    /// this one.
    /// </summary>
    [System.Runtime.InteropServices.GuidAttribute("D344207B-C991-11D3-BDD6-00500400405B")]
    [System.Runtime.InteropServices.TypeLibType(((short)(4160)))]
    [System.Runtime.InteropServices.ComImport()]
    public interface ITDCurve : ITDGeomEntity {
        
        /// <summary>
        /// DispId 3 again, with the same Document-in and IObject-out signature as the other Clone
        /// declarations here.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(3)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
        IObject Clone([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] Document pDoc);
        
        [System.Runtime.InteropServices.DispIdAttribute(5)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.IDispatch)]
        object get_SmartId([System.Runtime.InteropServices.InAttribute()] int trick = 0);
        
        /// <summary>
        /// Update, SetMove, Draw and isDeleted repeat the ITDComponent signatures and DispIds.
        /// Their vtable slots follow this interface's own declaration order, not ITDComponent's.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(12)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void Update();
        
        [System.Runtime.InteropServices.DispIdAttribute(13)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void SetMove([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] IMatrix motion);
        
        [System.Runtime.InteropServices.DispIdAttribute(14)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void Draw();
        
        [System.Runtime.InteropServices.DispIdAttribute(24)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        bool isDeleted();
        
        /// <summary>
        /// Both end points come back from a single native call through two out parameters.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(50)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void Ends([System.Runtime.InteropServices.OutAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] out IPoint pStart, [System.Runtime.InteropServices.OutAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] out IPoint pEnd);
        
        /// <summary>
        /// Takes no arguments and returns nothing. Any end points or interval read before the call
        /// are not refreshed, so read them again afterwards.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(51)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void Reverse();
        
        /// <summary>
        /// The two doubles are sent as given. Nothing on this side requires t0 to be below t1, so
        /// any ordering rule is enforced natively or not at all.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(56)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void SetInterval([System.Runtime.InteropServices.InAttribute()] double t0, [System.Runtime.InteropServices.InAttribute()] double t1);
        
        /// <summary>
        /// Returns the two bounds through out doubles in the same order that SetInterval takes
        /// them.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(57)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void GetInterval([System.Runtime.InteropServices.OutAttribute()] out double t0, [System.Runtime.InteropServices.OutAttribute()] out double t1);
        
        /// <summary>
        /// Takes one parameter value and returns a point and two vectors from a single native call.
        /// Each out parameter carries OptionalAttribute and a null DefaultParameterValue in
        /// metadata.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(58)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void Evaluate([System.Runtime.InteropServices.InAttribute()] double par, [System.Runtime.InteropServices.OptionalAttribute()] [System.Runtime.InteropServices.DefaultParameterValueAttribute(null)] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] out IPoint pPt, [System.Runtime.InteropServices.OptionalAttribute()] [System.Runtime.InteropServices.DefaultParameterValueAttribute(null)] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] out IVector pTan, [System.Runtime.InteropServices.OptionalAttribute()] [System.Runtime.InteropServices.DefaultParameterValueAttribute(null)] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] out IVector pDer2);
        
        /// <summary>
        /// The mode enum crosses as its underlying integer. pData goes in and pFeedback comes out
        /// as IDispatch objects, so both are used late-bound unless cast to a known interface.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(60)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void ConvertToNurbs([System.Runtime.InteropServices.InAttribute()] CONVTONURBS_MODE mode, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.IDispatch)] object pData, [System.Runtime.InteropServices.OutAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.IDispatch)] out object pFeedback);
        
        /// <summary>
        /// tMode is an enum passed as its integer, and the extension length is an ILength object
        /// rather than a raw double.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(64)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void ExtendTangent([System.Runtime.InteropServices.InAttribute()] TD_CV_END tMode, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] ILength pLen);
        
        /// <summary>
        /// Works in the opposite direction from get_ArcLengthByParam: this takes a length and
        /// returns a parameter, while that one takes two parameters and returns a length.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(65)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        double get_ParamByArcLength([System.Runtime.InteropServices.InAttribute()] double dlen);
        
        /// <summary>
        /// Takes a lower and an upper parameter and returns one double. Both bounds are sent as
        /// given, with no ordering check on this side.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(66)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        double get_ArcLengthByParam([System.Runtime.InteropServices.InAttribute()] double tinf, [System.Runtime.InteropServices.InAttribute()] double tsup);
        
        /// <summary>
        /// The guess parameter is always sent, even when bGuess is false, because it has no
        /// default. The projected point and its parameter come back through out parameters; the
        /// double carries OptionalAttribute with a 0d default.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(67)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void NormProject([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] IPoint pPoint, [System.Runtime.InteropServices.InAttribute()] bool onlyInside, [System.Runtime.InteropServices.InAttribute()] bool bGuess, [System.Runtime.InteropServices.InAttribute()] double dGuessPointPar, [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] [System.Runtime.InteropServices.OutAttribute()] out IPoint pProjectedPoint, [System.Runtime.InteropServices.OutAttribute()] [System.Runtime.InteropServices.OptionalAttribute()] [System.Runtime.InteropServices.DefaultParameterValueAttribute(0d)] out double dProjPointPar);
    }

    /// <summary>
    /// Declares no base interface. As a dual interface, its first six vtable entries are taken by
    /// IUnknown's three methods and IDispatch's four, so GetArcData sits at slot 7 and SetArcData
    /// at slot 8.
    /// </summary>
    [System.Runtime.InteropServices.GuidAttribute("A97BA425-0929-11D4-BDEB-00500400405B")]
    [System.Runtime.InteropServices.TypeLibType(((short)(4160)))]
    [System.Runtime.InteropServices.ComImport()]
    public interface ITDCvArc {
        
        /// <summary>
        /// Radius and center come out in the same order that SetArcData takes them, so values read
        /// here can be passed straight back.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(1)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void GetArcData(out double pRadius, [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] out IPoint pCenter);
        
        [System.Runtime.InteropServices.DispIdAttribute(2)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void SetArcData([System.Runtime.InteropServices.InAttribute()] double dRadius, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] IPoint pCenter);
        
        /// <summary>
        /// The two direction vectors come out x first, then y, matching the order SetVectors
        /// expects.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(3)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void GetVectors([System.Runtime.InteropServices.OutAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] out IVector pXDir, [System.Runtime.InteropServices.OutAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] out IVector pYDir);

        [System.Runtime.InteropServices.DispIdAttribute(4)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void SetVectors([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] IVector pXDir, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] IVector pYDir);
        
        /// <summary>
        /// Angles are plain doubles whose unit is not fixed by the signature. Reading them with
        /// GetAngles first shows the convention the native object uses.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(5)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void GetAngles(out double startAng, out double endAng);
        
        [System.Runtime.InteropServices.DispIdAttribute(6)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void SetAngles([System.Runtime.InteropServices.InAttribute()] double startAng, [System.Runtime.InteropServices.InAttribute()] double endAng);
    }

    /// <summary>
    /// Offers combined GetEllipseData and SetEllipseData alongside separate getters and setters for
    /// the center, the axis directions and the lengths. With the separate setters, each part is its
    /// own native call, whereas SetEllipseData sends all five values at once.
    /// </summary>
    [System.Runtime.InteropServices.GuidAttribute("D1DA4225-0C82-11D4-BDEE-00500400405B")]
    [System.Runtime.InteropServices.TypeLibType(((short)(4160)))]
    [System.Runtime.InteropServices.ComImport()]
    public interface ITDCvEllipse {
        
        /// <summary>
        /// Outputs come in this order: center, x direction, y direction, then the two semi-axis
        /// lengths. SetEllipseData takes the same order.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(1)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void GetEllipseData([System.Runtime.InteropServices.OutAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] out IPoint pCenter, [System.Runtime.InteropServices.OutAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] out IVector pXDir, [System.Runtime.InteropServices.OutAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] out IVector pYDir, out double semiaxX, out double semiaxY);
        
        [System.Runtime.InteropServices.DispIdAttribute(2)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void GetCenter([System.Runtime.InteropServices.OutAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] out IPoint pCenter);
        
        /// <summary>
        /// Returns only the two lengths; GetSemiAx returns the matching direction vectors.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(3)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void GetSemiAxLength(out double semiaxX, out double semiaxY);
        
        [System.Runtime.InteropServices.DispIdAttribute(4)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void GetSemiAx([System.Runtime.InteropServices.OutAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] out IVector pXDir, [System.Runtime.InteropServices.OutAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] out IVector pYDir);
        
        [System.Runtime.InteropServices.DispIdAttribute(5)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void SetCenter([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] IPoint pCenter);
        
        [System.Runtime.InteropServices.DispIdAttribute(6)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void SetSemiAx([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] IVector pXDir, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] IVector pYDir);
        
        /// <summary>
        /// Sets only the lengths, leaving the directions to SetSemiAx; both values are forwarded
        /// unchecked.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(7)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void SetSemiAxLength([System.Runtime.InteropServices.InAttribute()] double semiaxX, [System.Runtime.InteropServices.InAttribute()] double semiaxY);
        
        [System.Runtime.InteropServices.DispIdAttribute(8)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void SetEllipseData([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] IPoint pCenter, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] IVector pXDir, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] IVector pYDir, [System.Runtime.InteropServices.InAttribute()] double semiaxX, [System.Runtime.InteropServices.InAttribute()] double semiaxY);
        
        /// <summary>
        /// Same signature as ITDCvArc.GetAngles, but it uses DispId 9 and its own vtable slot.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(9)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void GetAngles(out double startAng, out double endAng);
        
        [System.Runtime.InteropServices.DispIdAttribute(10)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void SetAngles([System.Runtime.InteropServices.InAttribute()] double startAng, [System.Runtime.InteropServices.InAttribute()] double endAng);
    }

    [System.Runtime.InteropServices.GuidAttribute("A97BA423-0929-11D4-BDEB-00500400405B")]
    [System.Runtime.InteropServices.TypeLibType(((short)(4160)))]
    [System.Runtime.InteropServices.ComImport()]
    public interface ITDCvLine {
        
        /// <summary>
        /// Returns a start point and a direction vector rather than two points, unlike
        /// ITDCurve.Ends.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(1)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void GetLineData([System.Runtime.InteropServices.OutAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] out IPoint pStart, [System.Runtime.InteropServices.OutAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] out IVector pDir);
        
        [System.Runtime.InteropServices.DispIdAttribute(2)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void SetLineData([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] IPoint pStart, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] IVector pDir);
    }

    [System.Runtime.InteropServices.GuidAttribute("A3DD66C1-3793-11D7-806B-0050BAEEF105")]
    [System.Runtime.InteropServices.TypeLibType(((short)(4160)))]
    [System.Runtime.InteropServices.ComImport()]
    public interface ITDCvModified {
        
        /// <summary>
        /// Returns an untyped System.Array whose element type and rank are not fixed by the
        /// signature. The caller must inspect it, for example with GetType().GetElementType() and
        /// Rank, before indexing.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(1)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void GetModifiedData(out System.Array types);
    }

    [System.Runtime.InteropServices.GuidAttribute("D1DA4221-0C82-11D4-BDEE-00500400405B")]
    [System.Runtime.InteropServices.TypeLibType(((short)(4160)))]
    [System.Runtime.InteropServices.ComImport()]
    public interface ITDCvNurbs {
        
        /// <summary>
        /// Returns the degree as an int plus three untyped arrays, in the order that SetNurbsData
        /// takes them.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(1)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void GetNurbsData(out int deg, out System.Array poles, out System.Array knots, out System.Array weights);
        
        /// <summary>
        /// The arrays are passed by ref but marked In, so they are marshalled to the native side
        /// only, and any changes made there are not copied back to the caller.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(2)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void SetNurbsData([System.Runtime.InteropServices.InAttribute()] int deg, [System.Runtime.InteropServices.InAttribute()] ref System.Array poles, [System.Runtime.InteropServices.InAttribute()] ref System.Array knots, [System.Runtime.InteropServices.InAttribute()] ref System.Array weights);
    }

    [System.Runtime.InteropServices.GuidAttribute("D1DA4223-0C82-11D4-BDEE-00500400405B")]
    [System.Runtime.InteropServices.TypeLibType(((short)(4160)))]
    [System.Runtime.InteropServices.ComImport()]
    public interface ITDCvOffset {
        
        /// <summary>
        /// Returns an offset distance and a TDCurve; SetOffsetData takes the same pair in the same
        /// order.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(1)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void GetOffsetData(out double pOffset, [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] out TDCurve pCurve);
        
        [System.Runtime.InteropServices.DispIdAttribute(2)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void SetOffsetData([System.Runtime.InteropServices.InAttribute()] double dOffset, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] TDCurve pCurve);
    }

    [System.Runtime.InteropServices.GuidAttribute("D1DA4227-0C82-11D4-BDEE-00500400405B")]
    [System.Runtime.InteropServices.TypeLibType(((short)(4160)))]
    [System.Runtime.InteropServices.ComImport()]
    public interface ITDCvOnSrf {
        
        /// <summary>
        /// The surface comes back through an out parameter rather than a return value.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(1)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void GetSurface([System.Runtime.InteropServices.OutAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] out TDSurface pSurf);
        
        /// <summary>
        /// Answers with a VARIANT_BOOL, converted to a managed bool.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(2)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        bool isRelated();
    }

    /// <summary>
    /// DispIds start at 3 here, so late-bound callers must use 3 and 4. The vtable order is
    /// GetPoints then SetPoints, whatever the numbers.
    /// </summary>
    [System.Runtime.InteropServices.GuidAttribute("78D7FB17-1A1C-11D5-BE39-0050040DAC32")]
    [System.Runtime.InteropServices.TypeLibType(((short)(4160)))]
    [System.Runtime.InteropServices.ComImport()]
    public interface ITDDatumAxis {
        
        /// <summary>
        /// Both points come out in one call, start first, in the same order that SetPoints takes
        /// them.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(3)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void GetPoints([System.Runtime.InteropServices.OutAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] out IPoint pStart, [System.Runtime.InteropServices.OutAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] out IPoint pEnd);
        
        [System.Runtime.InteropServices.DispIdAttribute(4)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void SetPoints([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] IPoint pStart, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] IPoint pEnd);
    }

    /// <summary>
    /// Has only setters, with DispIds 6 to 8. The extension is set either by two ILength values or
    /// by a single ISmartId.
    /// </summary>
    [System.Runtime.InteropServices.GuidAttribute("350DC7C5-0978-11D5-A992-0001027DA814")]
    [System.Runtime.InteropServices.TypeLibType(((short)(4160)))]
    [System.Runtime.InteropServices.ComImport()]
    public interface ITDDatumPlane {
        
        [System.Runtime.InteropServices.DispIdAttribute(6)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void SetExtensionWidthHeight([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] ILength pWidth, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] ILength pHeight);
        
        /// <summary>
        /// Has the same signature as SetExtensionToFace, one ISmartId each, so only the DispId and
        /// vtable slot tell them apart. Passing the wrong kind of id is not caught at compile time.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(7)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void SetExtensionToObject([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] ISmartId pRefObj);
        
        [System.Runtime.InteropServices.DispIdAttribute(8)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void SetExtensionToFace([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] ISmartId pFace);
    }
}
