/*
 * Static helpers that set up an Infragistics UltraToolbarsManager and fill it: one applies shared
 * image and MDI settings, five add a tool of a given kind under a key, one adds a toolbar, and one
 * sets captions, tooltips and images for everything already added. The add helpers refuse
 * duplicate keys, returning -1 (or null for toolbars) without changing the manager, and give each
 * new tool a provisional caption taken from its key. Localization only touches the tools and
 * toolbars present when it runs, so it belongs after the adds, and it overwrites those provisional
 * captions.
 */
using System;
using System.Drawing;
using Infragistics.Win.UltraWinToolbars;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace ZentaRa
{
    public class clsUTbsMng
    {
        /// <summary>
        /// Works through a local alias of the passed manager and never reassigns the ref, so the
        /// caller's reference stays the same. White pixels in tool images render transparent, and
        /// images are sized 16x16 for small display and 24x24 for large.
        /// </summary>
        public static void TbsMngProp(ref UltraToolbarsManager objTbsMng)
        {
            UltraToolbarsManager ultraToolbarsManager = objTbsMng;
            ultraToolbarsManager.MdiMergeable = true;
            ultraToolbarsManager.ImageTransparentColor = Color.White;
            ultraToolbarsManager.ImageSizeSmall = new Size(16, 16);
            ultraToolbarsManager.ImageSizeLarge = new Size(24, 24);
        }

        /// <summary>
        /// Returns -1 without adding anything when the key is already in Tools; otherwise it
        /// returns what Tools.Add gives for the new ButtonTool. The provisional caption strips
        /// every "Tool" from the key, e.g. "SaveTool" becomes "Save".
        /// </summary>
        public static int TbsMngToolsAddButtonTool(ref UltraToolbarsManager objTbsMng, string key, ToolDisplayStyle displayStyle)
        {
            int result;
            if (objTbsMng.Tools.Exists(key))
            {
                result = -1;
            }
            else
            {
                ButtonTool buttonTool = new ButtonTool(key);
                ButtonTool tool = buttonTool;
                tool.SharedProps.DisplayStyle = displayStyle;
                tool.SharedProps.Caption = key.Replace("Tool", "");
                result = objTbsMng.Tools.Add(buttonTool);
            }
            return result;
        }

        /// <summary>
        /// Same duplicate-key rule as the button helper, but the result is typed object, so callers
        /// get either a boxed -1 or the boxed Tools.Add value.
        /// </summary>
        public static object TbsMngToolsAddListTool(ref UltraToolbarsManager objTbsMng, string key, ToolDisplayStyle displayStyle)
        {
            object result;
            if (objTbsMng.Tools.Exists(key))
            {
                result = -1;
            }
            else
            {
                ListTool listTool = new ListTool(key);
                ListTool tool = listTool;
                tool.SharedProps.DisplayStyle = displayStyle;
                tool.SharedProps.Caption = key.Replace("Tool", "");
                tool.ListToolItems.Clear();
                result = objTbsMng.Tools.Add(listTool);
            }
            return result;
        }

        /// <summary>
        /// Builds an MdiWindowListTool the same way as the list tool helper: caption derived from
        /// the key and an emptied item list before registration.
        /// </summary>
        public static object TbsMngToolsAddMdiWindowListTool(ref UltraToolbarsManager objTbsMng, string key, ToolDisplayStyle displayStyle)
        {
            object result;
            if (objTbsMng.Tools.Exists(key))
            {
                result = -1;
            }
            else
            {
                MdiWindowListTool mdiWindowListTool = new MdiWindowListTool(key);
                MdiWindowListTool tool = mdiWindowListTool;
                tool.SharedProps.DisplayStyle = displayStyle;
                tool.SharedProps.Caption = key.Replace("Tool", "");
                tool.ListToolItems.Clear();
                result = objTbsMng.Tools.Add(mdiWindowListTool);
            }
            return result;
        }

        public static object TbsMngToolsAddComboBoxTool(ref UltraToolbarsManager objTbsMng, string key, ToolDisplayStyle displayStyle)
        {
            object result;
            if (objTbsMng.Tools.Exists(key))
            {
                result = -1;
            }
            else
            {
                ComboBoxTool comboBoxTool = new ComboBoxTool(key);
                ComboBoxTool tool = comboBoxTool;
                tool.SharedProps.DisplayStyle = displayStyle;
                tool.SharedProps.Caption = key.Replace("Tool", "");
                result = objTbsMng.Tools.Add(comboBoxTool);
            }
            return result;
        }

        public static object TbsMngToolsAddPopupMenuTool(ref UltraToolbarsManager objTbsMng, string key, ToolDisplayStyle displayStyle)
        {
            object result;
            if (objTbsMng.Tools.Exists(key))
            {
                result = -1;
            }
            else
            {
                // Popup menus strip "MenuPopup" instead of "Tool", so the key "FileMenuPopup"
                // gives the caption "File".
                PopupMenuTool popupMenuTool = new PopupMenuTool(key);
                PopupMenuTool tool = popupMenuTool;
                tool.SharedProps.DisplayStyle = displayStyle;
                tool.SharedProps.Caption = key.Replace("MenuPopup", "");
                result = objTbsMng.Tools.Add(popupMenuTool);
            }
            return result;
        }

        /// <summary>
        /// Returns null rather than the existing toolbar when the key is taken, so callers have to
        /// check for null before using the result.
        /// </summary>
        public static UltraToolbar TbsMngAddToolbar(ref UltraToolbarsManager objTbsMng, string key)
        {
            UltraToolbar result;
            if (objTbsMng.Toolbars.Exists(key))
            {
                result = null;
            }
            else
            {
                result = objTbsMng.Toolbars.AddToolbar(key);
            }
            return result;
        }

        public static void UTbsMngLocalize(UltraToolbarsManager objTbsMng)
        {
            try
            {
                foreach (UltraToolbar ultraToolbar in objTbsMng.Toolbars)
                {
                    // Each toolbar title is looked up under its key plus "_Text", with the bare
                    // key passed as the second argument to GetString.
                    ultraToolbar.Text = clsGlobal.Rm.GetString(ultraToolbar.Key + "_Text", ultraToolbar.Key);
                }
                Image image = null;
                foreach (ToolBase toolBase in objTbsMng.Tools)
                {
                    // The caption is looked up under key plus "_Caption"; the second argument
                    // strips both suffixes in turn, e.g. "EditMenuPopup" gives "Edit" and
                    // "CopyTool" gives "Copy".
                    toolBase.SharedProps.Caption = clsGlobal.Rm.GetString(toolBase.Key + "_Caption", toolBase.Key.Replace("MenuPopup", "").Replace("Tool", ""));
                    toolBase.SharedProps.ToolTipText = toolBase.SharedProps.Caption;
                    // The image is looked up under the bare key; when nothing comes back, the tool
                    // keeps whatever image it already had.
                    image = clsGlobal.Rm.GetImage(toolBase.Key);
                    if (!Information.IsNothing(image))
                    {
                        toolBase.SharedProps.AppearancesSmall.Appearance.Image = image;
                        toolBase.SharedProps.AppearancesLarge.Appearance.Image = image;
                    }
                    // Only state buttons get a second image, keyed with "Pressed" appended, for
                    // their pressed appearance; the image variable is reused, so the check below
                    // tests this new lookup.
                    if (toolBase is StateButtonTool)
                    {
                        image = clsGlobal.Rm.GetImage(toolBase.Key + "Pressed");
                        if (!Information.IsNothing(image))
                        {
                            toolBase.SharedProps.AppearancesSmall.PressedAppearance.Image = image;
                            toolBase.SharedProps.AppearancesLarge.PressedAppearance.Image = image;
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                // Any exception ends localization at that point, leaving the toolbars and tools
                // handled so far already updated, and is shown in a critical message box with its
                // stack trace instead of being rethrown.
                ProjectData.SetProjectError(ex);
                Interaction.MsgBox(ex.Message + "\r\n" + ex.StackTrace, MsgBoxStyle.Critical, null);
                ProjectData.ClearProjectError();
            }
        }
    }
}
