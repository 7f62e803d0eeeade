// Stand-in for the part of the hyperMILL / hyperCAD-S API type library that the interop files of 037 name and do not
// hold: the root IApplication with its Application coclass interface, the tag classes enum, the add-in manager, the
// event manager coclass and the frame, layer, fixture and feature sets. Compiled into 037's assembly (see its csproj).
namespace JALBETRA.hyperMILL.API
{
    using System.Runtime.InteropServices;

    /// <summary>The application of one running hyperCAD-S with hyperMILL: its active document and settings.</summary>
    [ComImport, Guid("8E5C6A1B-3F0D-4C59-9E3B-6A2B0D1C7F41"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface IApplication
    {
        IDocument ActiveDocument { get; }
        IBaseApplication BaseApplication { get; }
        string GetProperty(string propName);
        void SetProperty(string propName, string propVal);
    }

    [ComImport, Guid("8E5C6A1B-3F0D-4C59-9E3B-6A2B0D1C7F42")]
    public interface Application : IApplication { }

    /// <summary>The values of ITag.IsATypeOf (as TagType).</summary>
    public enum TagClassEnum
    {
        TEXT = 2,
        INT = 4,
        REAL = 8,
    }

    [ComImport, Guid("8E5C6A1B-3F0D-4C59-9E3B-6A2B0D1C7F43"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface IHmAddInManager { }

    [ComImport, Guid("8E5C6A1B-3F0D-4C59-9E3B-6A2B0D1C7F44"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface _IHMEventManagerEvents_Event
    {
        event _IHMEventManagerEvents_OnEventEventHandler OnEvent;
    }

    [ComImport, Guid("8E5C6A1B-3F0D-4C59-9E3B-6A2B0D1C7F45")]
    public interface HMEventManager : IHMEventManager, _IHMEventManagerEvents_Event { }

    [ComImport, Guid("8E5C6A1B-3F0D-4C59-9E3B-6A2B0D1C7F46"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface IFrame { }

    [ComImport, Guid("8E5C6A1B-3F0D-4C59-9E3B-6A2B0D1C7F47"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface IFrameSet { }

    [ComImport, Guid("8E5C6A1B-3F0D-4C59-9E3B-6A2B0D1C7F48"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface ILayerManager { }

    [ComImport, Guid("8E5C6A1B-3F0D-4C59-9E3B-6A2B0D1C7F49"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface IFixtureAreaSet { }

    [ComImport, Guid("8E5C6A1B-3F0D-4C59-9E3B-6A2B0D1C7F4A"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface IFeaturelistSet { }
}
