/*
 * Finds running applications through the COM Running Object Table, resolves each registered entry
 * to an object, and keeps those that implement the add-in manager ROT interface as API
 * applications. GetApplication reuses that list and takes its first entry.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using System.Runtime.InteropServices;
using JALBETRA.hyperMILL.API;

namespace JALBETRA.hyperMILL.API
{
    [ProgId("hmAPI.AppCreator")]
    [ComVisible(true)]
    [Guid("53DFF1A4-6543-48A5-B3C4-48CA921B195F")]
    public class AppCreator
        : IHmApplicationCreator
    {
        public List<IApplication> GetApplications()
        {
            Dictionary<string, object> activeObjectsFromROT = global::ROTUtil.GetActiveObjectList();
            List<IApplication> resultApps = new List<IApplication>(activeObjectsFromROT.Count);
            foreach (KeyValuePair<string,object> kvp in activeObjectsFromROT)
            {
                string clsIdOrProgId = kvp.Key;
                // Keys containing a brace are treated as class IDs and converted to a ProgId
                // before the lookup.
                if(clsIdOrProgId.IndexOf("{") != -1)
                {
                    clsIdOrProgId = global::ROTUtil.ConvertClassIdToProgId(kvp.Key);
                }
                object hmAddInManager = global::ROTUtil.GetActiveObject(clsIdOrProgId);
                if (hmAddInManager != null)
                {
                    // The chained as-casts give null for objects lacking either interface, so
                    // those entries are skipped.
                    var hm_AddInManager = hmAddInManager as IHmAddInManager as IHmAddInManagerROT;
                    if (hm_AddInManager != null)
                    {
                        resultApps.Add(hm_AddInManager.GetAPIApplication());
                    }
                }
            }
            return resultApps;
        }

        public Application GetApplication()
        {
            var apps = GetApplications();
            if(apps.Count > 0)
            {
                // With several instances, the first listed is returned; null when none are found.
                return (Application)apps[0];
            }
            return null;
        }
    }
}
