/*
 * Holds constant strings naming this assembly, its design-time companion assembly and its resource
 * base name, several built from one shared prefix.
 */
namespace Infragistics
{
    using System;

    internal class AssemblyRef
    {
        public const string Design = "Infragistics4.Win.v24.1.Design, Version=24.1.20241.38, Culture=neutral, PublicKeyToken=7dd5c3163f2cd0cb";

        private const string AssemblyPrefix = "Infragistics4";

        public const string BaseResourceName = "Infragistics.Win.UltraWinGrid.DocumentExport.strings";

        /// <summary>
        /// Concatenating const strings gives a compile-time constant, so these names remain const
        /// and can be used as attribute arguments.
        /// </summary>
        internal const string AssemblyName = AssemblyPrefix + ".Win.UltraWinGrid.DocumentExport.v24.1";
        internal const string AssemblyProduct = AssemblyPrefix + ".Win.UltraWinGrid.DocumentExport";
        internal const string AssemblyDescriptionBase = "Infragistics UltraWinGrid Document Export class library";
        internal const string Configuration = "Release";
        internal const string ProductTitleSuffix = "";
    }
}
