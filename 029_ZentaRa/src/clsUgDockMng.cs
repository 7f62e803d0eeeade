/*
 * Suppresses the STA thread warning of an UltraDockManager through reflection: it asks the
 * manager's runtime type for the non-public instance field STAThreadWarningSuspended and sets it
 * to true on that manager. Since the field handle is held as object, both GetField and SetValue go
 * through Visual Basic late binding.
 */
using Infragistics.Win.UltraWinDock;
using Microsoft.VisualBasic.CompilerServices;
using System.Reflection;
using System.Runtime.CompilerServices;

namespace ZentaRa
{
    public class clsUgDockMng
    {
        public static void SuspendSTAThreadWarning(UltraDockManager dockManager)
        {
            object fieldInfo = RuntimeHelpers.GetObjectValue(NewLateBinding.LateGet(dockManager.GetType(), null, "GetField", new object[]
            {
                "STAThreadWarningSuspended",
                BindingFlags.Instance | BindingFlags.NonPublic
            }, null, null, null));
            string methodName = "SetValue";
            object[] arguments = new object[]
            {
                dockManager,
                true
            };
            object[] argumentsCopy = arguments;
            bool[] copyBack = new bool[]
            {
                true,
                false
            };
            bool[] copyBackCopy = copyBack;
            NewLateBinding.LateCall(fieldInfo, null, methodName, arguments, null, null, copyBack, true);
            // The copy-back flags let LateCall write the first argument back; when it does, that
            // value is converted to UltraDockManager and assigned to the parameter, which is a
            // by-value local.
            if (copyBackCopy[0])
            {
                dockManager = (UltraDockManager)Conversions.ChangeType(RuntimeHelpers.GetObjectValue(argumentsCopy[0]), typeof(UltraDockManager));
            }
        }
    }
}
