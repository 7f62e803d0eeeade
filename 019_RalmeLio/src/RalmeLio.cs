/*
 * Declares managed bindings for COM objects and their events. GplClass, MiniDictClass and
 * VarHClass are creatable COM classes, and their extern methods have no managed body: the runtime
 * forwards each call to the COM object using the dispatch identifier on it. The interfaces carry
 * the same identifiers and signatures, so the class members and interface members resolve to the
 * same COM calls. Events flow the other way: an IDispatch call on _IGplEvents reaches
 * _IGplEvents_SinkHelper.ReadyStateChange, which passes the integer to whatever delegate is stored
 * in its public field. A sink does nothing until that delegate is assigned.
 */
namespace RalmeLio {
    /// <summary>
    /// FHidden keeps the sink out of type-library browsing, and ClassInterfaceType.None gives COM
    /// no class interface, so COM sees the sink only through the _IGplEvents interface it
    /// implements.
    /// </summary>
    [System.Runtime.InteropServices.TypeLibType(System.Runtime.InteropServices.TypeLibTypeFlags.FHidden)]
    [System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)]
    public sealed class _IGplEvents_SinkHelper : _IGplEvents {
        /// <summary>
        /// Target for every ReadyStateChange notification this sink receives; while it is null,
        /// notifications are dropped without error. Being a public field, it can be replaced at any
        /// time, and the replacement takes effect on the next event.
        /// </summary>
        public _IGplEvents_ReadyStateChangeEventHandler m_ReadyStateChangeDelegate;
        /// <summary>
        /// Integer slot kept with the sink for the code that holds it; the constructor sets it to
        /// zero, and nothing in this class reads or changes it afterwards.
        /// </summary>
        public int m_dwCookie;
        /// <summary>
        /// Runs on the thread the COM source uses for the callback and invokes the delegate
        /// synchronously with the same value, for example an incoming 4 reaches the handler as 4.
        /// Any exception the handler throws propagates back to the COM caller rather than being
        /// caught here.
        /// </summary>
        public void ReadyStateChange(int a) {
            if (m_ReadyStateChangeDelegate != null) {
                m_ReadyStateChangeDelegate.Invoke(a);
                return;
            }
        }
        /// <summary>
        /// Being internal means only code in this assembly can create sinks. The explicit zero and
        /// null match the field defaults, so a new sink has no cookie and no handler.
        /// </summary>
        internal _IGplEvents_SinkHelper() {
            m_dwCookie = 0;
            m_ReadyStateChangeDelegate = null;
        }
    }
    /// <summary>
    /// Constructing GplClass makes the runtime create the COM object registered under this class
    /// identifier. ComSourceInterfaces names _IGplEvents as its outgoing event interface, as a list
    /// of names separated by nulls and ending with a double null. DefaultMember makes Command the
    /// member that late-bound callers reach when they use the object itself like a method.
    /// </summary>
    [System.Runtime.InteropServices.ComImport]
    [System.Runtime.InteropServices.Guid("8CC616D5-137C-11D3-816C-0060B0EE68F3")]
    [System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)]
    [System.Runtime.InteropServices.ComSourceInterfaces("RalmeLio._IGplEvents\0\0")]
    [System.Reflection.DefaultMember("Command")]
    public class GplClass : IGpl, Gpl, _IGplEvents_Event {
        /// <summary>
        /// InternalCall with extern means the body is supplied by the runtime's COM call path.
        /// UnmanagedType.Struct marshals the ref object as a VARIANT, so any boxed value or null
        /// can be passed in.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(3)]
        public virtual extern void Command1([System.Runtime.InteropServices.In] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] ref object vArg);
        /// <summary>
        /// The string crosses as a BSTR, which the marshaller allocates for the call, so callers
        /// pass an ordinary string.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(4)]
        public virtual extern void CommandString([System.Runtime.InteropServices.In] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string bArg);
        /// <summary>
        /// When C# callers omit Immediate, the compiler inserts true at the call site. Exec below
        /// has the same parameter shape but a separate dispatch identifier, 6 instead of 5, so the
        /// two are distinct COM members.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(5)]
        public virtual extern void Execute([System.Runtime.InteropServices.In] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string Statement, [System.Runtime.InteropServices.In] bool Immediate = true);
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(6)]
        public virtual extern void Exec([System.Runtime.InteropServices.In] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string Stat, [System.Runtime.InteropServices.In] bool Immed = true);
        /// <summary>
        /// Dispatch identifier -5 is the standard DISPID_EVALUATE. The result comes back as a
        /// VARIANT converted to object, so callers get a boxed value or null and must cast it
        /// themselves.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(-5)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)]
        public virtual extern object Evaluate([System.Runtime.InteropServices.In] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string Expression);
        /// <summary>
        /// Same shape as Evaluate but bound to dispatch identifier 7, so it reaches a separate COM
        /// member.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(7)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)]
        public virtual extern object Eval([System.Runtime.InteropServices.In] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string Expr);
        /// <summary>
        /// Parameters is marked In and Out and passed by ref, so the array is marshaled to the COM
        /// side and back. The callee may replace its contents or the whole array, so callers should
        /// read the variable again after the call instead of relying on the array they passed in.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(9)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)]
        public virtual extern object RunProcedure([System.Runtime.InteropServices.In] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string Name, [System.Runtime.InteropServices.In] [System.Runtime.InteropServices.Out] ref System.Array Parameters);
        /// <summary>
        /// Dispatch identifier 0 is DISPID_VALUE, the default member that DefaultMember also names.
        /// vArg0 is required, and vArg1 through vArg9 are Optional, so a caller sends between one
        /// and ten VARIANT arguments, each by reference.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(0)]
        public virtual extern void Command([System.Runtime.InteropServices.In] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] ref object vArg0, [System.Runtime.InteropServices.In] [System.Runtime.InteropServices.Optional] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] ref object vArg1, [System.Runtime.InteropServices.In] [System.Runtime.InteropServices.Optional] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] ref object vArg2, [System.Runtime.InteropServices.In] [System.Runtime.InteropServices.Optional] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] ref object vArg3, [System.Runtime.InteropServices.In] [System.Runtime.InteropServices.Optional] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] ref object vArg4, [System.Runtime.InteropServices.In] [System.Runtime.InteropServices.Optional] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] ref object vArg5, [System.Runtime.InteropServices.In] [System.Runtime.InteropServices.Optional] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] ref object vArg6, [System.Runtime.InteropServices.In] [System.Runtime.InteropServices.Optional] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] ref object vArg7, [System.Runtime.InteropServices.In] [System.Runtime.InteropServices.Optional] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] ref object vArg8, [System.Runtime.InteropServices.In] [System.Runtime.InteropServices.Optional] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] ref object vArg9);
    }
    /// <summary>
    /// This is a dual interface: callers can bind through its vtable or through IDispatch by the
    /// identifiers below. With vtable binding, the order of the members sets their slot positions,
    /// so reordering, inserting or removing members here breaks calls to the COM object.
    /// FNonExtensible means the object adds no members at run time beyond these.
    /// </summary>
    [System.Runtime.InteropServices.ComImport]
    [System.Reflection.DefaultMember("Command")]
    [System.Runtime.InteropServices.TypeLibType(System.Runtime.InteropServices.TypeLibTypeFlags.FDual | System.Runtime.InteropServices.TypeLibTypeFlags.FNonExtensible | System.Runtime.InteropServices.TypeLibTypeFlags.FDispatchable)]
    [System.Runtime.InteropServices.Guid("8CC616D4-137C-11D3-816C-0060B0EE68F3")]
    public interface IGpl {
        /// <summary>
        /// Signatures and dispatch identifiers mirror the GplClass members one for one, which lets
        /// GplClass satisfy this interface with those extern methods.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(3)]
        void Command1([System.Runtime.InteropServices.In] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] ref object vArg);
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(4)]
        void CommandString([System.Runtime.InteropServices.In] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string bArg);
        /// <summary>
        /// As on the class, Immediate defaults to true for callers that omit it.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(5)]
        void Execute([System.Runtime.InteropServices.In] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string Statement, [System.Runtime.InteropServices.In] bool Immediate = true);
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(6)]
        void Exec([System.Runtime.InteropServices.In] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string Stat, [System.Runtime.InteropServices.In] bool Immed = true);
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(-5)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)]
        object Evaluate([System.Runtime.InteropServices.In] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string Expression);
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(7)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)]
        object Eval([System.Runtime.InteropServices.In] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string Expr);
        /// <summary>
        /// The ref Array travels both ways, so the same re-read rule applies here as on
        /// GplClass.RunProcedure.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(9)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)]
        object RunProcedure([System.Runtime.InteropServices.In] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string Name, [System.Runtime.InteropServices.In] [System.Runtime.InteropServices.Out] ref System.Array Parameters);
        /// <summary>
        /// Default member under DISPID_VALUE, taking up to ten VARIANT arguments, of which only the
        /// first is required.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(0)]
        void Command([System.Runtime.InteropServices.In] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] ref object vArg0, [System.Runtime.InteropServices.In] [System.Runtime.InteropServices.Optional] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] ref object vArg1, [System.Runtime.InteropServices.In] [System.Runtime.InteropServices.Optional] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] ref object vArg2, [System.Runtime.InteropServices.In] [System.Runtime.InteropServices.Optional] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] ref object vArg3, [System.Runtime.InteropServices.In] [System.Runtime.InteropServices.Optional] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] ref object vArg4, [System.Runtime.InteropServices.In] [System.Runtime.InteropServices.Optional] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] ref object vArg5, [System.Runtime.InteropServices.In] [System.Runtime.InteropServices.Optional] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] ref object vArg6, [System.Runtime.InteropServices.In] [System.Runtime.InteropServices.Optional] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] ref object vArg7, [System.Runtime.InteropServices.In] [System.Runtime.InteropServices.Optional] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] ref object vArg8, [System.Runtime.InteropServices.In] [System.Runtime.InteropServices.Optional] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] ref object vArg9);
    }
    /// <summary>
    /// Another dual, non-extensible interface. DefaultMember names Value as the member late-bound
    /// callers reach by default, and as with IGpl, the member order fixes the vtable layout.
    /// </summary>
    [System.Runtime.InteropServices.ComImport]
    [System.Reflection.DefaultMember("Value")]
    [System.Runtime.InteropServices.Guid("18E3C0D6-70FE-11D3-817D-0060B0EE68F3")]
    [System.Runtime.InteropServices.TypeLibType(System.Runtime.InteropServices.TypeLibTypeFlags.FDual | System.Runtime.InteropServices.TypeLibTypeFlags.FNonExtensible | System.Runtime.InteropServices.TypeLibTypeFlags.FDispatchable)]
    public interface IVarH {
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(1)]
        void Set([System.Runtime.InteropServices.In] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] ref object @var, [System.Runtime.InteropServices.In] int hRes = 0);
        /// <summary>
        /// Takes a 16-bit unsigned code by value and returns nothing, so any result is visible only
        /// through the object's own later state.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(3)]
        void ChangeType([System.Runtime.InteropServices.In] ushort vt);
    }
    /// <summary>
    /// Creatable COM class that implements the Scripting dictionary interface plus IEnumerable,
    /// which lets foreach enumerate it. ComConversionLoss records that some type information was
    /// lost when its description was imported into managed form.
    /// </summary>
    [System.Runtime.InteropServices.ComImport]
    [System.Runtime.InteropServices.Guid("F709A334-92BC-11D3-BE81-0060B0EB1D67")]
    [System.Runtime.InteropServices.ComConversionLoss]
    [System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)]
    public class MiniDictClass : Scripting.IDictionary, MiniDict, System.Collections.IEnumerable {
        /// <summary>
        /// set_Item, let_Item and get_Item share dispatch identifier 0 and are told apart by
        /// invocation kind. By the usual convention, set_ is reference assignment, let_ is value
        /// assignment and get_ is a read, with the new value in pRetItem and both arguments passed
        /// as VARIANTs by ref.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.CompilerServices.SpecialName]
        [System.Runtime.InteropServices.DispId(0)]
        public virtual extern void set_Item([System.Runtime.InteropServices.In] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] ref object Key, [System.Runtime.InteropServices.In] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] ref object pRetItem);
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.CompilerServices.SpecialName]
        [System.Runtime.InteropServices.DispId(0)]
        public virtual extern void let_Item([System.Runtime.InteropServices.In] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] ref object Key, [System.Runtime.InteropServices.In] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] ref object pRetItem);
        /// <summary>
        /// Read side of the default indexed Item. Key is passed as a VARIANT, so keys of any type
        /// reach the COM side unchanged in form.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.CompilerServices.SpecialName]
        [System.Runtime.InteropServices.DispId(0)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)]
        public virtual extern object get_Item([System.Runtime.InteropServices.In] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] ref object Key);
        /// <summary>
        /// Key and Item are passed as VARIANTs by ref under dispatch identifier 1.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(1)]
        public virtual extern void Add([System.Runtime.InteropServices.In] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] ref object Key, [System.Runtime.InteropServices.In] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] ref object Item);
        /// <summary>
        /// Property getter returning the entry count as a 32-bit int under dispatch identifier 2.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.CompilerServices.SpecialName]
        [System.Runtime.InteropServices.DispId(2)]
        public virtual extern int get_Count();
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(3)]
        public virtual extern bool Exists([System.Runtime.InteropServices.In] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] ref object Key);
        /// <summary>
        /// Returned as a single VARIANT, so callers must cast the object to whatever form the COM
        /// side supplies. Keys below is returned the same way.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(4)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)]
        public virtual extern object Items();
        /// <summary>
        /// Only a setter is declared for this dispatch identifier. It takes the existing key and
        /// the replacement in p1, both as VARIANTs.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.CompilerServices.SpecialName]
        [System.Runtime.InteropServices.DispId(5)]
        public virtual extern void set_Key([System.Runtime.InteropServices.In] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] ref object Key, [System.Runtime.InteropServices.In] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] ref object p1);
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(6)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)]
        public virtual extern object Keys();
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(7)]
        public virtual extern void Remove([System.Runtime.InteropServices.In] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] ref object Key);
        /// <summary>
        /// Takes no arguments. Unlike Remove, it needs no key.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(8)]
        public virtual extern void RemoveAll();
        /// <summary>
        /// The setter and getter share dispatch identifier 9 and use the Scripting CompareMethod
        /// enumeration, so the value travels as that enum's integer.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.CompilerServices.SpecialName]
        [System.Runtime.InteropServices.DispId(9)]
        public virtual extern void set_CompareMode([System.Runtime.InteropServices.In] Scripting.CompareMethod pcomp);
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.CompilerServices.SpecialName]
        [System.Runtime.InteropServices.DispId(9)]
        public virtual extern Scripting.CompareMethod get_CompareMode();
        /// <summary>
        /// Dispatch identifier -4 is the standard DISPID_NEWENUM. FRestricted hides it from
        /// late-bound script callers. The custom marshaler wraps the COM enumerator as a
        /// System.Collections.IEnumerator, which is what lets foreach enumerate the dictionary.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.TypeLibFunc(System.Runtime.InteropServices.TypeLibFuncFlags.FRestricted)]
        [System.Runtime.InteropServices.DispId(-4)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.CustomMarshaler, MarshalType = "System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        public virtual extern System.Collections.IEnumerator GetEnumerator();
        /// <summary>
        /// FHidden keeps this getter out of browsing, though it stays callable. The key goes in as
        /// a VARIANT, and the result comes back as a VARIANT that callers must cast.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.CompilerServices.SpecialName]
        [System.Runtime.InteropServices.DispId(10)]
        [System.Runtime.InteropServices.TypeLibFunc(System.Runtime.InteropServices.TypeLibFuncFlags.FHidden)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)]
        public virtual extern object get_HashVal([System.Runtime.InteropServices.In] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] ref object Key);
    }
    /// <summary>
    /// Constructing VarHClass creates the COM object registered under this identifier. It
    /// implements IVarH with the same dispatch identifiers, so calls through the class or the
    /// interface reach the same members.
    /// </summary>
    [System.Runtime.InteropServices.ComImport]
    [System.Reflection.DefaultMember("Value")]
    [System.Runtime.InteropServices.Guid("18E3C0D7-70FE-11D3-817D-0060B0EE68F3")]
    [System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)]
    public class VarHClass : IVarH, VarH {
        /// <summary>
        /// As on IVarH, hRes defaults to 0 for callers that omit it.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(1)]
        public virtual extern void Set([System.Runtime.InteropServices.In] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] ref object @var, [System.Runtime.InteropServices.In] int hRes = 0);
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(3)]
        public virtual extern void ChangeType([System.Runtime.InteropServices.In] ushort vt);
    }
    /// <summary>
    /// InterfaceIsIDispatch makes this a pure dispinterface. The event source calls it through
    /// IDispatch::Invoke by dispatch identifier, not through vtable slots, so the DispId on each
    /// member is what routes a call to the sink's matching method.
    /// </summary>
    [System.Runtime.InteropServices.ComImport]
    [System.Runtime.InteropServices.Guid("8CC616D6-137C-11D3-816C-0060B0EE68F3")]
    [System.Runtime.InteropServices.TypeLibType(System.Runtime.InteropServices.TypeLibTypeFlags.FDispatchable)]
    [System.Runtime.InteropServices.InterfaceType(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch)]
    public interface _IGplEvents {
        /// <summary>
        /// -609 is the standard DISPID_READYSTATECHANGE. An Invoke with that identifier lands in
        /// _IGplEvents_SinkHelper.ReadyStateChange, carrying the new state as an int.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(-609)]
        void ReadyStateChange([System.Runtime.InteropServices.In] int newReadyState);
    }
    /// <summary>
    /// ComVisible(false) keeps this delegate type out of what COM sees. Its single int parameter
    /// matches ReadyStateChange, so the sink can pass the value straight through.
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(false)]
    public delegate void _IGplEvents_ReadyStateChangeEventHandler([System.Runtime.InteropServices.In] int newReadyState);
}
