using System;
using System.Drawing;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Drawing.Design;
using Infragistics.Controls.Barcodes;

namespace Infragistics.Win.DataVisualization
{
    /// <summary>
    /// A control that generates an ultra-light weight barcode from enforcing the QR code 2D standard.
    /// </summary>
    /// <seealso cref="Infragistics.Win.DataVisualization.UltraCode39Barcode" />
    /// <seealso cref="Infragistics.Win.DataVisualization.UltraCode128Barcode" />
    /// <seealso cref="Infragistics.Win.DataVisualization.UltraDataMatrixBarcode" />
    /// <seealso cref="Infragistics.Win.DataVisualization.UltraQRCodeBarcode" />
    /// <seealso cref="Infragistics.Win.DataVisualization.UltraUPCABarcode" />
    /// <seealso cref="Infragistics.Win.DataVisualization.UltraUPCEBarcode" />
    /// <seealso cref="Infragistics.Win.DataVisualization.UltraPDF417Barcode" />
    /// <seealso cref="Infragistics.Win.DataVisualization.UltraRoyalMailBarcode" />
    /// <seealso cref="Infragistics.Win.DataVisualization.UltraEAN8Barcode" />
    /// <seealso cref="Infragistics.Win.DataVisualization.UltraEAN13Barcode" />

    [Designer("Infragistics.Win.DataVisualization.Design.DVBaseControlDesigner, Infragistics4.Win.v17.2.Design, Version=17.2.20172.1000, Culture=neutral, PublicKeyToken=7dd5c3163f2cd0cb", typeof(IDesigner))]
    [ToolboxBitmap(typeof(UltraQRCodeBarcode), "ToolboxBitmaps.CLR4.UltraQRCodeBarcode.png")]
    [ToolboxItem(true)]
    [LicenseProvider(typeof(Infragistics.Win.DataVisualization.UltraLicenseProvider))]
    [UltraLicense("UltraQRCodeBarcode")]
    public class UltraQRCodeBarcode : GridBarcodeBase, IUltraLicensedComponent
    {
        #region Members

        /// <summary>
        /// Holds the licence returned by LicenseManager.Validate. It stays null when the licence
        /// file is not found, or when the returned licence is not an UltraLicense.
        /// </summary>
        UltraLicense license;

        #endregion // Members

        #region Constructor

        /// <summary>
        /// Initializes a new instance of the <see cref="UltraQRCodeBarcode"/> class.
        /// </summary>
        public UltraQRCodeBarcode() : this(new XamQRCodeBarcode())
        {

        }

        /// <summary>
        /// This constructor is the one that does the work. The public constructor only supplies a
        /// new XamQRCodeBarcode. The instance passed here is handed to the base class, and the
        /// Implementation property later casts it back to XamQRCodeBarcode.
        /// </summary>
        internal UltraQRCodeBarcode(XamQRCodeBarcode impl) : base(impl)
        {
            // Validation runs before OnCreateImplementation, so a licence exception other than
            // FileNotFoundException propagates and the rendering proxy is never created.
            try
            {
                // The "as" cast means any licence that is not an UltraLicense is stored as null
                // rather than raising an error.
                this.license = LicenseManager.Validate(typeof(UltraQRCodeBarcode), this) as UltraLicense;
            }
            catch (System.IO.FileNotFoundException)
            {
            }

            // This must run after base(impl) has stored the implementation, because
            // OnCreateImplementation reads this.Implementation to attach the proxy.
            this.OnCreateImplementation();
        }

        #endregion Constructor

        #region Public Properties

        #region ApplicationIndicator

        /// <summary>
        /// Gets or sets the application indicator.
        /// </summary>
        [LocalizedCategory("LC_Data")]
        [LocalizedDescription("LD_UltraQRCodeBarcode_P_ApplicationIndicator")]
        public string ApplicationIndicator
        {
            get { return this.Implementation.ApplicationIndicator; }
            set { this.Implementation.ApplicationIndicator = value; }
        }

        /// <summary>
        /// Returns whether the <see cref="ApplicationIndicator"/> property is set
        /// </summary>
        protected bool ShouldSerializeApplicationIndicator()
        {
            // The empty string counts as the default. A null ApplicationIndicator still compares
            // unequal to it, so null would be serialized.
            return this.ApplicationIndicator != @"";
        }

        /// <summary>
        /// Resets the <see cref="ApplicationIndicator"/> property.
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Advanced)]
        public void ResetApplicationIndicator()
        {
            // Resets to the same empty string that ShouldSerializeApplicationIndicator treats as
            // the default, keeping the two in step.
            this.ApplicationIndicator = @"";
        }

        #endregion //ApplicationIndicator

        #region EciHeaderDisplayMode

        /// <summary>
        /// Gets or sets the decs indicator positioning.
        /// </summary>
        [LocalizedCategory("LC_Appearance")]
        [LocalizedDescription("LD_UltraQRCodeBarcode_P_EciHeaderDisplayMode")]
        public HeaderDisplayMode EciHeaderDisplayMode
        {
            get
            {
                // The numeric value is cast straight across between the two HeaderDisplayMode
                // enums. This only stays correct while both enums share the same underlying
                // values.
                return (HeaderDisplayMode)this.Implementation.EciHeaderDisplayMode;
            }
            set
            {
                this.Implementation.EciHeaderDisplayMode = (Infragistics.Controls.Barcodes.HeaderDisplayMode)value;
            }
        }

        /// <summary>
        /// Returns whether the property is set to a non-default value
        /// </summary>
        protected bool ShouldSerializeEciHeaderDisplayMode()
        {
            // Hide is the default here and must match ResetEciHeaderDisplayMode. If the two
            // disagree, the designer writes out values that Reset would not restore.
            return this.EciHeaderDisplayMode != HeaderDisplayMode.Hide;
        }

        /// <summary>
        /// Resets the property to its default value
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Advanced)]
        public void ResetEciHeaderDisplayMode()
        {
            this.EciHeaderDisplayMode = HeaderDisplayMode.Hide;
        }

        #endregion //EciHeaderDisplayMode

        #region EciNumber

        /// <summary>
        /// Gets or sets the Extended Channel Interpretation number.
        /// </summary>
        [LocalizedCategory("LC_Data")]
        [LocalizedDescription("LD_UltraQRCodeBarcode_P_EciNumber")]
        public int EciNumber
        {
            get
            {
                return this.Implementation.EciNumber;
            }
            set
            {
                this.Implementation.EciNumber = value;
            }
        }

        
        /// <summary>
        /// Returns whether the property is set to a non-default value
        /// </summary>
        protected bool ShouldSerializeEciNumber()
        {
            // 3 is the default ECI number. This value must stay identical to the one in
            // ResetEciNumber.
            return this.EciNumber != 3;
        }

        /// <summary>
        /// Resets the property to its default value
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Advanced)]
        public void ResetEciNumber()
        {
            // Assigns through the property, so the value reaches the implementation just as a user
            // assignment would.
            this.EciNumber = 3;
        }

        #endregion //EciNumber

        #region EncodingMode

        /// <summary>
        /// Gets or sets the encoding mode.
        /// </summary>
        [LocalizedCategory("LC_Data")]
        [LocalizedDescription("LD_UltraQRCodeBarcode_P_EncodingMode")]
        public EncodingMode EncodingMode
        {
            get
            {
                // This is an enum-to-enum cast by underlying value. No check is made that the
                // value is defined in the target enum.
                return (EncodingMode)this.Implementation.EncodingMode;
            }
            set
            {
                this.Implementation.EncodingMode = (Infragistics.Controls.Barcodes.EncodingMode)value;
            }
        }

        
        /// <summary>
        /// Returns whether the property is set to a non-default value
        /// </summary>
        protected bool ShouldSerializeEncodingMode()
        {
            // Undefined is the default encoding mode. Only other values are written by the
            // designer.
            return this.EncodingMode != Infragistics.Win.DataVisualization.EncodingMode.Undefined;
        }

        /// <summary>
        /// Resets the property to its default value
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Advanced)]
        public void ResetEncodingMode()
        {
            this.EncodingMode = Infragistics.Win.DataVisualization.EncodingMode.Undefined;
        }

        #endregion //EncodingMode

        #region ErrorCorrectionLevel

        /// <summary>
        /// Gets or sets the error correction level.
        /// </summary>
        [LocalizedCategory("LC_Data")]
        [LocalizedDescription("LD_UltraQRCodeBarcode_P_ErrorCorrectionLevel")]
        public QRCodeErrorCorrectionLevel ErrorCorrectionLevel
        {
            get
            {
                // The cast relies on the wrapper's QRCodeErrorCorrectionLevel matching the
                // implementation's enum value for value.
                return (QRCodeErrorCorrectionLevel)this.Implementation.ErrorCorrectionLevel;
            }
            set
            {
                this.Implementation.ErrorCorrectionLevel = (Infragistics.Controls.Barcodes.QRCodeErrorCorrectionLevel)value;
            }
        }

        
        /// <summary>
        /// Returns whether the property is set to a non-default value
        /// </summary>
        protected bool ShouldSerializeErrorCorrectionLevel()
        {
            // Medium is the default level, shared with ResetErrorCorrectionLevel.
            return this.ErrorCorrectionLevel != QRCodeErrorCorrectionLevel.Medium;
        }

        /// <summary>
        /// Resets the property to its default value
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Advanced)]
        public void ResetErrorCorrectionLevel()
        {
            this.ErrorCorrectionLevel = QRCodeErrorCorrectionLevel.Medium;
        }

        #endregion //ErrorCorrectionLevel

        #region Fnc1Mode

        /// <summary>
        /// Gets or sets the <see cref="Infragistics.Win.DataVisualization.Fnc1Mode"/> for the barcode.
        /// </summary>
        [LocalizedCategory("LC_Data")]
        [LocalizedDescription("LD_UltraQRCodeBarcode_P_Fnc1Mode")]
        public Fnc1Mode Fnc1Mode
        {
            get
            {
                return (Fnc1Mode)this.Implementation.Fnc1Mode;
            }
            set
            {
                this.Implementation.Fnc1Mode = (Infragistics.Controls.Barcodes.Fnc1Mode)value;
            }
        }

        
        /// <summary>
        /// Returns whether the property is set to a non-default value
        /// </summary>
        protected bool ShouldSerializeFnc1Mode()
        {
            // None is the default FNC1 mode, shared with ResetFnc1Mode.
            return this.Fnc1Mode != Infragistics.Win.DataVisualization.Fnc1Mode.None;
        }

        /// <summary>
        /// Resets the property to its default value
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Advanced)]
        public void ResetFnc1Mode()
        {
            this.Fnc1Mode = Infragistics.Win.DataVisualization.Fnc1Mode.None;
        }

        #endregion //Fnc1Mode

        #region Implementation
        /// <summary>
        /// Hides the base Implementation with the concrete type. The cast throws
        /// InvalidCastException if _implementation is not a XamQRCodeBarcode.
        /// </summary>
        internal new XamQRCodeBarcode Implementation
        {
            get { return (XamQRCodeBarcode)_implementation; }
        }
        #endregion //Implementation

        

        #region SizeVersion

        /// <summary>
        /// Gets or sets the size version.
        /// </summary>
        [LocalizedCategory("LC_Data")]
        [LocalizedDescription("LD_UltraQRCodeBarcode_P_SizeVersion")]
        public SizeVersion SizeVersion
        {
            get
            {
                return (SizeVersion)this.Implementation.SizeVersion;
            }
            set
            {
                this.Implementation.SizeVersion = (Infragistics.Controls.Barcodes.SizeVersion)value;
            }
        }

        
        /// <summary>
        /// Returns whether the property is set to a non-default value
        /// </summary>
        protected bool ShouldSerializeSizeVersion()
        {
            // Undefined is the default size version, shared with ResetSizeVersion.
            return this.SizeVersion != Infragistics.Win.DataVisualization.SizeVersion.Undefined;
        }

        /// <summary>
        /// Resets the property to its default value
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Advanced)]
        public void ResetSizeVersion()
        {
            this.SizeVersion = Infragistics.Win.DataVisualization.SizeVersion.Undefined;
        }

        #endregion //SizeVersion

        #region Reset

        /// <summary>
        /// Restores all properties to their initial values.
        /// </summary>
        public override void Reset()
        {
            // Each barcode-specific property is reset to the default its ShouldSerialize method
            // checks against. The shared base properties are reset afterwards.
            this.ResetApplicationIndicator();
            this.ResetEciHeaderDisplayMode();
            this.ResetEciNumber();
            this.ResetEncodingMode();
            this.ResetErrorCorrectionLevel();
            this.ResetFnc1Mode();
            this.ResetSizeVersion();

            // The base reset runs last, after every QR-specific property has been restored.
            base.Reset();
        }

        #endregion //Reset

        #endregion //Public Properties

        #region Design-Time Properties

        #region About

        /// <summary>
        /// Returns and launches the "About dialog" which displays licensing information.
        /// </summary>
        [ParenthesizePropertyName(true)]
        [DesignOnly(true)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Editor(typeof(DataVisualization.AboutDialogEditor), typeof(UITypeEditor))]
        [LocalizedDescription("LD_UltraQRCodeBarcode_P_About")]
        [LocalizedCategory("LC_Design")]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public object About
        {
            get
            {
                // Always null. The value only exists so the property grid can show the About
                // editor.
                return null;
            }
        }

        #endregion //About

        #region License Info
        UltraLicense IUltraLicensedComponent.License
        {
            // May be null when licence validation found no licence file.
            get { return license; }
        }
        #endregion License Info

        #endregion Design-Time Properties

        #region Methods

        #region OnCreateImplementation
        private void OnCreateImplementation()
        {
            // Called from the constructor, so Width and Height are the control's size at
            // construction time. OnHandleCreated resizes the proxy again once the handle exists.
            this.Proxy = new GDIComponentProxy(this);
            this.Proxy.OnResize(this.Width, this.Height);
            // The proxy is created and sized before it is given to the implementation, so the
            // implementation receives a container that already has dimensions.
            this.Implementation.ProvideContainer(this.Proxy);
        }
        #endregion //OnCreateImplementation

        #region OnHandleCreated
        /// <summary>
        /// Raises the HandleCreated event and resizes the rendering proxy to the control's size.
        /// </summary>
        /// <param name="e">An <see cref="T:System.EventArgs"/> that contains the event data.</param>
        protected override void OnHandleCreated(EventArgs e)
        {
            base.OnHandleCreated(e);
            // Syncs the proxy with the size the control has once its handle exists, which may
            // differ from the constructor-time size.
            this.Proxy.OnResize(this.Width, this.Height);
        }
        #endregion //OnHandleCreated

        #endregion
     
        #region TextChanged

        #region Hidden

        /// <summary>
        /// Occurs when the value of the Text property changes.
        /// </summary>
        /// <remarks>
        /// <para class="note"><b>Note: </b> This member is intended for internal use only and will not be visible for General/XPlatform control editions.</para>
        /// </remarks>
        [Browsable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public new event EventHandler TextChanged;

        /// <summary>
        /// Raises the <see cref="E:System.Windows.Forms.Control.TextChanged"/> event.
        /// </summary>
        /// <param name="e">A <see cref="T:System.EventArgs"/> that contains the event data.</param>
        /// <remarks>
        /// <para class="note"><b>Note: </b> This member is intended for internal use only and will not be visible for General/XPlatform control editions.</para>
        /// </remarks>
        [EditorBrowsable(EditorBrowsableState.Never)]
        protected override void OnTextChanged(EventArgs e)
        {
            // Only forwards to the base. The event declared with "new" above is a separate field
            // that this method never raises.
            base.OnTextChanged(e);
        }

        #endregion //Hidden

        #endregion //TextChanged

        #region Hide Base Class Properties

        #region FontBrush

        /// <summary>
        /// Specifies the foreground brush that will be used to draw the text on the barcode. Note, this is only used for Linear Barcodes that support a text display.
        /// </summary>
        /// <remarks>
        /// <para class="note"><b>Note: </b> This member is intended for internal use only and will not be visible for General/XPlatform control editions.</para>
        /// </remarks>
        [Browsable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public new Brush FontBrush
        {
            get { return base.FontBrush; }
            set { base.FontBrush = value; }
        }


        /// <summary>
        /// Returns whether the property is set to a non-default value
        /// </summary>
        /// <remarks>
        /// <para class="note"><b>Note: </b> This member is intended for internal use only and will not be visible for General/XPlatform control editions.</para>
        /// </remarks>
        [Browsable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        protected new bool ShouldSerializeFontBrush()
        {
            return base.ShouldSerializeFontBrush();
        }

        /// <summary>
        /// Resets the property to its default value
        /// </summary>
        /// <remarks>
        /// <para class="note"><b>Note: </b> This member is intended for internal use only and will not be visible for General/XPlatform control editions.</para>
        /// </remarks>
        [Browsable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public new void ResetFontBrush()
        {
            base.ResetFontBrush();
        }

        #endregion //FontBrush

        #region FontFamily

        /// <summary>
        /// Gets or sets the font family that will be used to draw any text on the barcode. Note, this is only used for Linear Barcodes that support a text display.
        /// </summary>
        /// <remarks>
        /// <para class="note"><b>Note: </b> This member is intended for internal use only and will not be visible for General/XPlatform control editions.</para>
        /// </remarks>
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Browsable(false)]
        public new string FontFamily
        {
            get { return base.FontFamily; }
            set { base.FontFamily = value; }
        }


        /// <summary>
        /// Returns whether the property is set to a non-default value
        /// </summary>
        /// <remarks>
        /// <para class="note"><b>Note: </b> This member is intended for internal use only and will not be visible for General/XPlatform control editions.</para>
        /// </remarks>
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Browsable(false)]
        protected new bool ShouldSerializeFontFamily()
        {
            return base.ShouldSerializeFontFamily();
        }

        /// <summary>
        /// Resets the property to its default value
        /// </summary>
        /// <remarks>
        /// <para class="note"><b>Note: </b> This member is intended for internal use only and will not be visible for General/XPlatform control editions.</para>
        /// </remarks>
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Browsable(false)]
        public new void ResetFontFamily()
        {
            base.ResetFontFamily();
        }

        #endregion //FontFamily

        #region FontSize

        /// <summary>
        /// Gets or sets the font size that will be used to draw any text on the barcode. Note, this is only used for Linear Barcodes that support a text display.
        /// </summary>
        /// <remarks>
        /// <para class="note"><b>Note: </b> This member is intended for internal use only and will not be visible for General/XPlatform control editions.</para>
        /// </remarks>
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Browsable(false)]
        public new double FontSize
        {
            get { return base.FontSize; }
            set { base.FontSize = value; }
        }


        /// <summary>
        /// Returns whether the property is set to a non-default value
        /// </summary>
        /// <remarks>
        /// <para class="note"><b>Note: </b> This member is intended for internal use only and will not be visible for General/XPlatform control editions.</para>
        /// </remarks>
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Browsable(false)]
        protected new bool ShouldSerializeFontSize()
        {
            return base.ShouldSerializeFontSize();
        }

        /// <summary>
        /// Resets the property to its default value
        /// </summary>
        /// <remarks>
        /// <para class="note"><b>Note: </b> This member is intended for internal use only and will not be visible for General/XPlatform control editions.</para>
        /// </remarks>
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Browsable(false)]
        public new void ResetFontSize()
        {
            base.ResetFontSize();
        }

        #endregion //FontSize

        #region FontStyle

        /// <summary>
        /// Gets or sets the font style that will be used to draw any text on the barcode. Note, this is only used for Linear Barcodes that support a text display.
        /// </summary>
        /// <remarks>
        /// <para class="note"><b>Note: </b> This member is intended for internal use only and will not be visible for General/XPlatform control editions.</para>
        /// </remarks>
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Browsable(false)]
        public new System.Drawing.FontStyle FontStyle
        {
            get { return base.FontStyle; }
            set { base.FontStyle = value; }
        }


        /// <summary>
        /// Returns whether the property is set to a non-default value
        /// </summary>
        /// <remarks>
        /// <para class="note"><b>Note: </b> This member is intended for internal use only and will not be visible for General/XPlatform control editions.</para>
        /// </remarks>
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Browsable(false)]
        protected new bool ShouldSerializeFontStyle()
        {
            return base.ShouldSerializeFontStyle();
        }

        /// <summary>
        /// Resets the property to its default value
        /// </summary>
        /// <remarks>
        /// <para class="note"><b>Note: </b> This member is intended for internal use only and will not be visible for General/XPlatform control editions.</para>
        /// </remarks>
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Browsable(false)]
        public new void ResetFontStyle()
        {
            base.ResetFontStyle();
        }

        #endregion //FontStyle

        #endregion //Hide Base Class Properties
    }
}
