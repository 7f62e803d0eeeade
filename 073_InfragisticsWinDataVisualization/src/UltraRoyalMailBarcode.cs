using System;
using System.Drawing;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Drawing.Design;
using Infragistics.Controls.Barcodes;

namespace Infragistics.Win.DataVisualization
{
    /// <summary>
    /// A control that generates an ultra-light weight barcode from enforcing the RoyalMail 2D standard.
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
    [ToolboxBitmap(typeof(UltraRoyalMailBarcode), "ToolboxBitmaps.CLR4.UltraRoyalMailBarcode.png")]
    [ToolboxItem(true)]
    [LicenseProvider(typeof(Infragistics.Win.DataVisualization.UltraLicenseProvider))]
    [UltraLicense("UltraRoyalMailBarcode")]
    public class UltraRoyalMailBarcode : GridBarcodeBase, IUltraLicensedComponent
    {
        #region Members

        /// <summary>
        /// Holds the validated licence, or null when the licence file is missing or the result is
        /// not an UltraLicense.
        /// </summary>
        UltraLicense license;

        #endregion // Members

        #region Constructor

        /// <summary>
        /// Initializes a new instance of the <see cref="UltraRoyalMailBarcode"/> class.
        /// </summary>
        public UltraRoyalMailBarcode() : this(new XamRoyalMailBarcode())
        {

        }

        /// <summary>
        /// The public constructor delegates here with a new XamRoyalMailBarcode. The base stores
        /// it, and Implementation casts it back to that type.
        /// </summary>
        internal UltraRoyalMailBarcode(XamRoyalMailBarcode impl) : base(impl)
        {
            // Only FileNotFoundException is swallowed. Other validation failures abort
            // construction before the proxy is created.
            try
            {
                license = LicenseManager.Validate(typeof(UltraRoyalMailBarcode), this) as UltraLicense;
            }
            catch (System.IO.FileNotFoundException)
            {
            }

            // Needs the implementation already stored by base(impl), because it calls
            // Implementation.ProvideContainer.
            OnCreateImplementation();
        }

        #endregion Constructor

        #region Implementation
        internal new XamRoyalMailBarcode Implementation
        {
            // Throws InvalidCastException if the stored implementation is not a
            // XamRoyalMailBarcode.
            get { return (XamRoyalMailBarcode)this._implementation; }
        }
        #endregion //Implementation

        #region ShowText

        /// <summary>
        /// Gets or sets whether or not to print the prefix for the shipment code value and the shipment routing code value. If true, the prefix is printed; otherwise, the prefix is not printed.
        /// </summary>
        [LocalizedCategory("LC_Appearance")]
        [LocalizedDescription("LD_UltraRoyalMailBarcode_P_ShowText")]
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
        /// Returns whether the property is set to a non-default value
        /// </summary>
        protected bool ShouldSerializeShowText()
        {
            // false is the default, so ShowText is serialized only when true.
            return this.ShowText;
        }

        /// <summary>
        /// Resets the property to its default value
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Advanced)]
        public void ResetShowText()
        {
            // Must match the default assumed by ShouldSerializeShowText.
            this.ShowText = false;
        }

        #endregion //ShowText

        #region Reset

        /// <summary>
        /// Restores all properties to their initial values.
        /// </summary>
        public override void Reset()
        {
            // The Royal Mail property is reset first, and the shared base properties afterwards.
            this.ResetShowText();

            base.Reset();
        }

        #endregion //Reset

        #region Design-Time Properties

        #region About

        /// <summary>
        /// Returns and launches the "About dialog" which displays licensing information.
        /// </summary>
        [ParenthesizePropertyName(true)]
        [DesignOnly(true)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Editor(typeof(Infragistics.Win.DataVisualization.AboutDialogEditor), typeof(UITypeEditor))]
        [LocalizedDescription("LD_UltraRoyalMailBarcode_P_About")]
        [LocalizedCategory("LC_Design")]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public object About
        {
            get
            {
                // Always null. The value only exists to host the About dialog editor in the
                // designer.
                return null;
            }
        }

        #endregion //About

        #region License Info
        UltraLicense IUltraLicensedComponent.License
        {
            // Null when licence validation did not produce an UltraLicense.
            get { return this.license; }
        }
        #endregion License Info

        #endregion Design-Time Properties

        #region Methods

        #region OnCreateImplementation
        private void OnCreateImplementation()
        {
            // Uses the size at construction time. OnHandleCreated resizes again later.
            this.Proxy = new GDIComponentProxy(this);
            this.Proxy.OnResize(this.Width, this.Height);
            // The proxy is sized before it is handed to the implementation.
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
            // Re-syncs the proxy with the control's size once the window handle exists.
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
            // Only forwards to the base. The hiding TextChanged event declared above is not raised
            // here.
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
