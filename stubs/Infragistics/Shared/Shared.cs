// Stand-in for Infragistics.Shared (not served by any registry), written from the project's calls.
using System;
using System.ComponentModel;

namespace Infragistics.Shared
{
    /// <summary>Base of the sub-objects (appearances, columns, tools ...): carries a Tag.</summary>
    public class SubObjectBase
    {
        public object Tag { get; set; }
        internal event EventHandler SubObjectChanged;
        protected internal void NotifyChanged() { SubObjectChanged?.Invoke(this, EventArgs.Empty); }
    }

    /// <summary>Keeps customized resource strings; the stand-in only stores them.</summary>
    public class ResourceCustomizer
    {
        private readonly System.Collections.Generic.Dictionary<string, string> _strings = new System.Collections.Generic.Dictionary<string, string>();
        public void SetCustomizedString(string resourceName, string customizedText) { _strings[resourceName] = customizedText; }
        public string GetCustomizedString(string resourceName) { string s; return _strings.TryGetValue(resourceName, out s) ? s : null; }
        public void ResetAllCustomizedStrings() { _strings.Clear(); }
    }

    /// <summary>The licence of a control; the stand-in never hands one out.</summary>
    public class UltraLicense : License
    {
        public override string LicenseKey { get { return null; } }
        public override void Dispose() { }
    }

    [AttributeUsage(AttributeTargets.Class)]
    public sealed class UltraLicenseAttribute : Attribute
    {
        public UltraLicenseAttribute(string productName) { ProductName = productName; }
        public string ProductName { get; }
    }

    public interface IUltraLicensedComponent
    {
        UltraLicense License { get; }
    }

    /// <summary>Licence provider: there is no licence here, so it always refuses.</summary>
    public class UltraLicenseProvider : LicenseProvider
    {
        public override License GetLicense(LicenseContext context, Type type, object instance, bool allowExceptions)
        {
            if (allowExceptions)
                throw new LicenseException(type, instance, "No Infragistics licence is installed.");
            return null;
        }
    }
}
