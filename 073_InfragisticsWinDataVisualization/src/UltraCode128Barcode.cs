using System;
using System.Linq;
using System.ComponentModel;
using Infragistics.Win.DataVisualization;
using Infragistics.Controls.Barcodes;
using Infragistics.Shared;
using System.Drawing.Design;
using System.Drawing;
using System.IO;
using System.Security.Permissions;

namespace Infragistics.Win.DataVisualization
{
    #region UltraCode128Barcode

    /// <summary>
    /// A <see cref="GridBarcodeBase"/> which encodes the string information
    /// from its <see cref="BarcodeBase.Text"/> property into barcode data 
    /// and visually displays the resulting barcode.
    /// </summary>
    [UltraLicense("UltraCode128Barcode")]
    [LicenseProvider(typeof(UltraLicenseProvider))]
    [Designer("Infragistics.Win.DataVisualization.Design.DVBaseControlDesigner, Infragistics4.Win.v17.2.Design, Version=17.2.20172.1000, Culture=neutral, PublicKeyToken=7dd5c3163f2cd0cb", typeof(System.ComponentModel.Design.IDesigner))]
    [ToolboxBitmap(typeof(UltraCode128Barcode), "ToolboxBitmaps.CLR4.UltraCode128Barcode.png")]
    [ToolboxItem(true)]
    public class UltraCode128Barcode : GridBarcodeBase, IUltraLicensedComponent
    {
        #region Private Members

        /// <summary>
        /// Stays null when validation throws FileNotFoundException or returns a licence that is not
        /// an UltraLicense.
        /// </summary>
        private UltraLicense license;

        #endregion Private Members

        #region Constructor

        /// <summary>
        /// Initializies a new <see cref="UltraCode128Barcode"/> control.
        /// </summary>
        public UltraCode128Barcode()
            : this(new XamCode128Barcode())
        {
        }

        /// <summary>
        /// Validation runs before the implementation is connected to the proxy, so a validation
        /// error other than FileNotFoundException stops construction before any drawing surface
        /// exists.
        /// </summary>
        internal UltraCode128Barcode(XamCode128Barcode impl)
            : base(impl)
        {
            try
            {
                // LicenseManager.Validate throws LicenseException when no valid licence is found,
                // and that is not caught here; only a missing file is ignored.
                this.license = LicenseManager.Validate(typeof(UltraCode128Barcode), this) as UltraLicense;
            }
            catch (FileNotFoundException)
            {
            }

            // Must run after base(impl) so that Implementation already returns the Code 128 object
            // that receives the proxy.
            this.OnCreateImplementation();
        }

        #endregion Constructor

        #region Base Overrides

        #region CodeType

        /// <summary>
        /// Gets or sets the <see cref="Code128CodeType"/> to be used when generating barcode data.
        /// </summary>
        /// <seealso cref="Code128CodeType"/>
        [LocalizedCategory("LC_Behavior")]
        [LocalizedDescription("LD_UltraCode128Barcode_P_CodeType")]
        public Code128CodeType CodeType
        {
            get
            {
                // The value is cast between the two Code128CodeType enums by value, so their
                // member values must line up.
                return (Code128CodeType)this.Implementation.CodeType;
            }
            set
            {
                this.Implementation.CodeType = (Controls.Barcodes.Code128CodeType)value;
            }
        }
        /// <summary>
        /// Returns whether the <see cref="CodeType"/> property should be serialized.
        /// </summary>
        /// <returns>True if CodeType should be serialized; false if not.</returns>
        protected bool ShouldSerializeCodeType()
        {
            // Standard is the default; it must stay equal to the value in ResetCodeType.
            return (this.CodeType != Code128CodeType.Standard);
        }
        /// <summary>
        /// Resets the <see cref="CodeType"/> property to its default state.
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Advanced)]
        public void ResetCodeType()
        {
            this.CodeType = Code128CodeType.Standard;
        }

        #endregion CodeType

        #region Implementation

        internal new XamCode128Barcode Implementation
        {
            // Hides the base Implementation with the Code 128 type; the cast holds because the
            // constructor takes only an XamCode128Barcode.
            get { return (XamCode128Barcode)this._implementation; }
        }

        #endregion Implementation

        #region ShowText

        /// <summary>
        /// Gets or sets a value indicating whether the text from the barcode's 
        /// <see cref="BarcodeBase.Text"/> is visually represented.
        /// </summary>
        [LocalizedCategory("LC_Appearance")]
        [LocalizedDescription("LD_UltraCode128Barcode_P_ShowText")]
        public bool ShowText
        {
            get
            {
                return this.Implementation.ShowText;
            }
            set
            {
                this.Implementation.ShowText = value;
            }
        }
        /// <summary>
        /// Returns whether the <see cref="ShowText"/> property should be serialized.
        /// </summary>
        /// <returns>True if ShowText should be serialized; false if not.</returns>
        protected bool ShouldSerializeShowText()
        {
            // ShowText defaults to true here, so it is written only when false; the Code 39
            // control defaults it to false.
            return (!this.ShowText);
        }
        /// <summary>
        /// Resets the <see cref="ShowText"/> property to its default state.
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Advanced)]
        public void ResetShowText()
        {
            this.ShowText = true;
        }

        #endregion ShowText

        #endregion Base Overrides

        #region Methods

        #region Reset

        /// <summary>
        /// Resets all of the properties on the <see cref="UltraCode128Barcode"/> control to their default state.
        /// </summary>
        public override void Reset()
        {
            // Code 128 properties are reset before base.Reset, which then resets the grid and
            // shared properties.
            this.ResetCodeType();
            this.ResetShowText();

            base.Reset();
        }

        #endregion Reset

        #endregion Methods

        #region Hidden Properties

        #region About

        /// <summary>
        /// Gets a value that will invoke the about dialog when clicked.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Editor(typeof(AboutDialogEditor), typeof(UITypeEditor))]
        [DesignOnly(true)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        [LocalizedCategory("LC_Design")]
        [LocalizedDescription("LD_UltraCode128Barcode_P_About")]
        [ParenthesizePropertyName(true)]
        public object About
        {
            // Always null; the property exists only so the designer can show the about editor.
            get { return null; }
        }
        #endregion About

        #region License
        /// <summary>
        /// Gets the <see cref="UltraLicense"/> with which the control is initialized.
        /// </summary>
        UltraLicense IUltraLicensedComponent.License
        {
            get { return this.license; }
        }
        #endregion License

        #endregion Hidden Properties

        #region Constructor Helper Methods

        /// <summary>
        /// Creates the GDI proxy, sizes it to the control's current bounds and gives it to the
        /// implementation as its drawing container, in that order.
        /// </summary>
        private void OnCreateImplementation()
        {
            this.Proxy = new GDIComponentProxy(this);
            // Width and Height may still be the defaults at construction, which is why
            // OnHandleCreated resizes again.
            this.Proxy.OnResize(Width, Height);
            this.Implementation.ProvideContainer(this.Proxy);
        }

        #endregion Constructor Helper Methods

        #region OnHandleCreated

        protected override void OnHandleCreated(EventArgs e)
        {
            base.OnHandleCreated(e);
            // Resizes the proxy again once a handle exists, by which point the designer or caller
            // may have set the final size.
            Proxy.OnResize(Width, Height);
        }

        #endregion OnHandleCreated

        #region Overridden Events

        #region TextChanged

        /// <summary>
        /// Hides Control.TextChanged from the property grid and from IntelliSense; this new event
        /// is separate from the inherited one.
        /// </summary>
        [Browsable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public new event EventHandler TextChanged;

        /// <summary>
        /// Called when the TextChanged event is invoked
        /// </summary>
        /// <param name="e">Event arguments</param>
        [EditorBrowsable(EditorBrowsableState.Never)]
        protected override void OnTextChanged(EventArgs e)
        {
            // Only forwards to the base, which raises the inherited TextChanged, not the new event
            // declared above.
            base.OnTextChanged(e);
        }

        #endregion TextChanged

        #endregion Overridden Events
    }

    #endregion UltraCode128Barcode
}
