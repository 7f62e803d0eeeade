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
    #region UltraCode39Barcode

    /// <summary>
    /// A <see cref="GridBarcodeBase"/> which encodes the string information
    /// from its <see cref="BarcodeBase.Text"/> property into barcode data 
    /// and visually displays the resulting barcode.
    /// </summary>
    [UltraLicense("UltraCode39Barcode")]
    [LicenseProvider(typeof(UltraLicenseProvider))]
    [Designer("Infragistics.Win.DataVisualization.Design.DVBaseControlDesigner, Infragistics4.Win.v17.2.Design, Version=17.2.20172.1000, Culture=neutral, PublicKeyToken=7dd5c3163f2cd0cb", typeof(System.ComponentModel.Design.IDesigner))]
    [ToolboxBitmap(typeof(UltraCode39Barcode), "ToolboxBitmaps.CLR4.UltraCode39Barcode.png")]
    [ToolboxItem(true)]
    public class UltraCode39Barcode : GridBarcodeBase, IUltraLicensedComponent
    {
        #region Private Members

        /// <summary>
        /// Stays null when validation throws FileNotFoundException or the result is not an
        /// UltraLicense.
        /// </summary>
        private UltraLicense license;

        #endregion Private Members

        #region Constructor

        /// <summary>
        /// Initializies a new <see cref="UltraCode39Barcode"/> control.
        /// </summary>
        public UltraCode39Barcode()
            : this( new XamCode39Barcode() )
        {
        }

        /// <summary>
        /// The licence is validated before the implementation is wired to the proxy; only
        /// FileNotFoundException is swallowed, so other validation errors end construction.
        /// </summary>
        internal UltraCode39Barcode(XamCode39Barcode impl)
            : base(impl)
        {
            try
            {
                // Validate throws LicenseException when the licence is invalid, and this is not
                // caught.
                this.license = LicenseManager.Validate(typeof(UltraCode39Barcode), this) as UltraLicense;
            }
            catch (FileNotFoundException)
            {
            }

            // Depends on base(impl) having already stored the Code 39 implementation that
            // Implementation casts.
            this.OnCreateImplementation();
        }

        #endregion Constructor

        #region Base Overrides

        #region Extended

        /// <summary>
        /// Gets or sets the value indicating whether it is OK to generate barcode data where one or more code 39 characters not defined by the code 39 specification.
        /// </summary>
        [LocalizedCategory("LC_Appearance")]
        [LocalizedDescription("LD_UltraCode39Barcode_P_Extended")]
        public bool Extended
        {
            get
            {
                // Extended defaults to false and is serialized only when true; keep this in line
                // with ResetExtended.
                return this.Implementation.Extended;
            }
            set
            {
                this.Implementation.Extended = value;
            }
        }
        /// <summary>
        /// Returns whether the <see cref="Extended"/> property should be serialized.
        /// </summary>
        /// <returns>True if Extended should be serialized; false if not.</returns>
        protected bool ShouldSerializeExtended()
        {
            // Returning the value itself means the default is false, the same value ResetExtended
            // restores.
            return (this.Extended);
        }
        /// <summary>
        /// Resets the <see cref="Extended"/> property to its default state.
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Advanced)]
        public void ResetExtended()
        {
            this.Extended = false;
        }

        #endregion Extended

        #region Implementation

        internal new XamCode39Barcode Implementation
        {
            // Hides the base Implementation; the cast is valid because only an XamCode39Barcode
            // reaches the constructor.
            get { return (XamCode39Barcode)this._implementation; }
        }

        #endregion Implementation

        #region ShouldGenerateChecksum

        /// <summary>
        /// Gets or sets a value indicating whether it is OK to generate barcode data where 
        /// the source data does not already contain a checksum digit.
        /// </summary>
        [LocalizedCategory("LC_Data")]
        [LocalizedDescription("LD_UltraCode39Barcode_P_ShouldGenerateChecksum")]
        public bool ShouldGenerateChecksum
        {
            get
            {
                // Defaults to false; it is serialized only when true and reset to false.
                return this.Implementation.ShouldGenerateChecksum;
            }
            set
            {
                this.Implementation.ShouldGenerateChecksum = value;
            }
        }
        /// <summary>
        /// Returns whether the <see cref="ShouldGenerateChecksum"/> property should be serialized.
        /// </summary>
        /// <returns>True if ShouldGenerateChecksum should be serialized; false if not.</returns>
        protected bool ShouldSerializeShouldGenerateChecksum()
        {
            // Serialized only when true, matching the false default in
            // ResetShouldGenerateChecksum.
            return (this.ShouldGenerateChecksum);
        }
        /// <summary>
        /// Resets the <see cref="ShouldGenerateChecksum"/> property to its default state.
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Advanced)]
        public void ResetShouldGenerateChecksum()
        {
            this.ShouldGenerateChecksum = false;
        }

        #endregion ShouldGenerateChecksum

        #region ShowText

        /// <summary>
        /// Gets or sets a value indicating whether the text from the barcode's 
        /// <see cref="BarcodeBase.Text"/> is visually represented.
        /// </summary>
        [LocalizedCategory("LC_Appearance")]
        [LocalizedDescription("LD_UltraCode39Barcode_P_ShowText")]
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
            // Unlike the Code 128 control, ShowText defaults to false here, so it is serialized
            // only when true.
            return (this.ShowText);
        }
        /// <summary>
        /// Resets the <see cref="ShowText"/> property to its default state.
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Advanced)]
        public void ResetShowText()
        {
            // Must stay false to agree with ShouldSerializeShowText; otherwise a reset control
            // would still be written to designer code.
            this.ShowText = false;
        }

        #endregion ShowText

        #endregion Base Overrides

        #region Methods

        #region Reset

        /// <summary>
        /// Resets all of the properties on the <see cref="UltraCode39Barcode"/> control to their default state.
        /// </summary>
        public override void Reset()
        {
            // The three Code 39 properties are reset before base.Reset resets the grid and shared
            // ones; none depends on another, so their order here does not matter.
            this.ResetExtended();
            this.ResetShouldGenerateChecksum();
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
        [LocalizedDescription("LD_UltraCode39Barcode_P_About")]
        [ParenthesizePropertyName(true)]
        public object About
        {
            // Always null; the editor attribute opens the about dialog at design time.
            get { return null; }
        }
        #endregion About

        #region License
        /// <summary>
        /// Gets the <see cref="UltraLicense"/> with which the control is initialized.
        /// </summary>
        UltraLicense IUltraLicensedComponent.License
        {
            // May be null when licence validation in the constructor threw FileNotFoundException.
            get { return this.license; }
        }
        #endregion License

        #endregion Hidden Properties

        #region Constructor Helper Methods

        /// <summary>
        /// The proxy is created, sized and then passed to the implementation, so the implementation
        /// receives a container that already has a size.
        /// </summary>
        private void OnCreateImplementation()
        {
            this.Proxy = new GDIComponentProxy(this);
            // At construction the size may not be final, so OnHandleCreated resizes again.
            this.Proxy.OnResize(Width, Height);
            this.Implementation.ProvideContainer(this.Proxy);
        }

        #endregion Constructor Helper Methods

        #region OnHandleCreated

        protected override void OnHandleCreated(EventArgs e)
        {
            base.OnHandleCreated(e);
            // Runs after base.OnHandleCreated so the proxy gets the size the control has once its
            // handle exists.
            Proxy.OnResize(Width, Height);
        }

        #endregion OnHandleCreated

        #region Overridden Events

        #region TextChanged

        /// <summary>
        /// Hides Control.TextChanged from designers and IntelliSense.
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
            // Forwards to the base only; the hiding event above is not raised here.
            base.OnTextChanged(e);
        }

        #endregion TextChanged

        #endregion Overridden Events
    }

    #endregion UltraCode39Barcode
}
