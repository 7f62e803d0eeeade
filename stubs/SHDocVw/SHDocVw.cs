// Stand-in for the Internet Explorer automation types (COM reference SHDocVw: InternetExplorer,
// IWebBrowser2, tagREADYSTATE). Only the types the callers name; no class carries the ProgId
// "InternetExplorer.Application", so CreateObject finds no browser, as on a machine without IE.
namespace SHDocVw
{
    public enum tagREADYSTATE
    {
        READYSTATE_UNINITIALIZED = 0,
        READYSTATE_LOADING = 1,
        READYSTATE_LOADED = 2,
        READYSTATE_INTERACTIVE = 3,
        READYSTATE_COMPLETE = 4
    }

    public delegate void DWebBrowserEvents2_OnQuitEventHandler();

    public interface IWebBrowser2
    {
        bool Visible { get; set; }
        bool Silent { get; set; }
        bool Busy { get; }
        tagREADYSTATE ReadyState { get; }
        object Document { get; }
        void Navigate(string URL, ref object Flags, ref object TargetFrameName, ref object PostData, ref object Headers);
        void Quit();
    }

    public interface InternetExplorer : IWebBrowser2
    {
        event DWebBrowserEvents2_OnQuitEventHandler OnQuit;
    }
}
