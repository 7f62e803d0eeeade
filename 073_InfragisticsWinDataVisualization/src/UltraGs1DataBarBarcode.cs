using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Infragistics.Controls.Barcodes;
using Infragistics.Win;

namespace Infragistics.Win.DataVisualization
{
	/// <summary>
	/// An UltraControl for rendering Data Bar bar codes in a Windows Forms application.
	/// </summary>
	[ToolboxBitmap(typeof(UltraGs1DataBarBarcode), "ToolboxBitmaps.CLR4.UltraGs1DataBarBarcode.png")]
	[ToolboxItem(true)]
	[LicenseProvider(typeof(UltraLicenseProvider))]
	[Designer("Infragistics.Win.DataVisualization.Design.DVBaseControlDesigner, Infragistics4.Win.v17.2.Design, Version=17.2.20172.1000, Culture=neutral, PublicKeyToken=7dd5c3163f2cd0cb", typeof(System.ComponentModel.Design.IDesigner))]
	[UltraLicense("UltraGs1DataBarBarcode")]
	public class UltraGs1DataBarBarcode : GridBarcodeBase, IUltraLicensedComponent
	{
		#region Constructor
		private UltraLicense license = null;
		/// <summary>
		/// The public constructor builds its own XamGs1DataBarBarcode, so the internal constructor
		/// always receives an implementation of the matching type.
		/// </summary>
		public UltraGs1DataBarBarcode() : this(new XamGs1DataBarBarcode())
		{
		}
        internal UltraGs1DataBarBarcode(XamGs1DataBarBarcode impl)
            : base(impl)
		{
			// Obtain the license for this component.
			try
			{
				// Validate throws LicenseException when no valid license exists; only
				// FileNotFoundException is caught, leaving license null, and any other failure
				// escapes the constructor.
				this.license = LicenseManager.Validate(typeof(UltraGs1DataBarBarcode), this) as UltraLicense;
			}
				// If the file is not found, license will be left null.
			catch (System.IO.FileNotFoundException)
			{
			
			}

			// This runs after base(impl), because OnCreateImplementation reads Implementation,
			// which casts the stored _implementation.
			this.OnCreateImplementation();
		}
		#endregion // Constructor

		#region Properties
		#region CodeType

		/// <summary>
		/// Gets or sets a value that determines which GS1 DataBar code type is to be rendered.
		/// </summary>
		[LocalizedDescription("LD_UltraGs1DataBarBarcode_P_CodeType")]
		[LocalizedCategory("LC_Data")]
		public GS1CodeType CodeType
		{
			get
			{
				return this.Implementation.CodeType;
			}
			set
			{
				this.Implementation.CodeType = value;
			}
		}

		/// <summary>
		/// Determines if the CodeType property is to be serialized.
		/// </summary>
		protected bool ShouldSerializeCodeType()
		{
			// Omnidirectional is the default, so only a different code type is serialized;
			// ResetCodeType must restore the same value.
			return this.CodeType != GS1CodeType.Omnidirectional;
		}

		/// <summary>
		/// Resets the CodeType property to its default value.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public void ResetCodeType()
		{
			this.CodeType = GS1CodeType.Omnidirectional;
		}
		#endregion // CodeType

        #region XamGs1DataBarBarcode
        internal XamGs1DataBarBarcode Implementation
		{
			get
			{
                // The cast holds because every constructor path passes a XamGs1DataBarBarcode to
                // the base.
                return (XamGs1DataBarBarcode)this._implementation;
			}
        }

		#endregion
		#endregion // Properties

		#region Methods

		#region ShowText

		/// <summary>
		/// Gets or sets whether the data used to generate the code is to be rendered as a string of text at the bottom of the bar code.
		/// </summary>
		[LocalizedDescription("LD_UltraGs1DataBarBarcode_P_ShowText")]
		[LocalizedCategory("LC_Appearance")]
		public bool ShowText
		{
			get { return this.Implementation.ShowText; }
			set { this.Implementation.ShowText = value; }
		}

		/// <summary>
		/// Determines if the ShowText property is to be serialized.
		/// </summary>
		protected bool ShouldSerializeShowText()
		{
			// The default is false, so the property is serialized only when it is true, which
			// matches ResetShowText.
			return this.ShowText;
		}

		/// <summary>
		/// Resets the ShowText property to its default value.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public void ResetShowText()
		{
			this.ShowText = false;
		}
		#endregion // ShowText

		#region Reset

		/// <summary>
		/// Resets all property values to default
		/// </summary>
		public override void Reset()
		{
			// Reset the site specific properties
			this.ResetCodeType();

			// CodeType and ShowText are reset before base.Reset so the control-specific defaults
			// are restored along with the shared ones.
			this.ResetShowText();

			// Let the base reset
			base.Reset();
		}

		#endregion // Reset
		#endregion // Methods

		#region IUltraLicensedComponent Members

		[LocalizedDescription("LD_UltraGs1DataBarBarcode_P_About")]
		[LocalizedCategory("LC_Design")]
		[DesignOnly(true)]
		[ParenthesizePropertyName(true)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[Editor(typeof(AboutDialogEditor), typeof(System.Drawing.Design.UITypeEditor))]
		[EditorBrowsable(EditorBrowsableState.Never)]
		public object About
		{
			get { return null; }
		}

		/// <summary>
		/// This property is null when the license file was not found.
		/// </summary>
		UltraLicense IUltraLicensedComponent.License
		{
			get { return this.license; }
		}

		#endregion

		#region CreateOwnerProxies

		private void OnCreateImplementation()
		{
			
			// The proxy is sized before ProvideContainer, so the implementation receives a
			// container that already has the control's dimensions.
			this.Proxy = new GDIComponentProxy(this);
			this.Proxy.OnResize(this.Width, this.Height);

			this.Implementation.ProvideContainer(this.Proxy);

		}

		#region OnHandleCreated
		/// <summary>
		/// Raises the HandleCreated event
		/// </summary>
		protected override void OnHandleCreated(EventArgs e)
		{
			base.OnHandleCreated(e);
			// The size is pushed again after the handle exists, because the bounds can change
			// between construction and handle creation.
			this.Proxy.OnResize(this.Width, this.Height);
		}
		#endregion

		#endregion

		#region Duplicate properties

		/// <summary>
		/// Occurs when the text has changed. This is a duplicate or invalid event.
		/// </summary>
		/// <remarks>This is a duplicate or invalid event.</remarks>
		[EditorBrowsable(EditorBrowsableState.Never)]
		[Browsable(false)]
		public new event System.EventHandler TextChanged;

		/// <summary>
		/// Raises the TextChanged event of the barcode controls. Text is invalid for barcode controls.
		/// </summary>
		/// <remarks>This is a duplicate or invalid member.</remarks>
		/// <param name="e">Event args</param>
		[EditorBrowsable(EditorBrowsableState.Never)]
		protected override void OnTextChanged(EventArgs e)
		{
			base.OnTextChanged(e);
		}


		/// <summary>
		/// Gets or sets the FontBrush. This is a duplicate or invalid property.
		/// </summary>
		/// <remarks>This is a duplicate or invalid property.</remarks>
		[EditorBrowsable(EditorBrowsableState.Never)]
		[Browsable(false)]
		public new  Brush FontBrush
		{
			// This member only hides the inherited property from the designer and editor and
			// forwards to the base, so values set in code still reach it.
			get { return base.FontBrush; }
			set { base.FontBrush = value; }
		}

		/// <summary>
		/// Determines if the FontBrush property is to be serialized. This is a duplicate or invalid property.
		/// </summary>
		/// <returns>True if property is to be serialized otherwise false</returns>			
		/// <remarks>This is a duplicate or invalid property.</remarks>
		[EditorBrowsable(EditorBrowsableState.Never)]
		[Browsable(false)]
		protected new bool ShouldSerializeFontBrush()
		{
			// Serialization is delegated to the base, so hiding this member does not change what
			// the designer writes.
			return base.ShouldSerializeFontBrush();
		}
		/// <summary>
		/// Resets the FontBrush property back to its default value. This is a duplicate or invalid property.
		/// </summary>
		/// <remarks>This is a duplicate or invalid property.</remarks>
		[EditorBrowsable(EditorBrowsableState.Never)]
		[Browsable(false)]
		public new  void ResetFontBrush()
		{
			base.ResetFontBrush();
		}
		/// <summary>
		/// Gets or sets the FontFamily. This is a duplicate or invalid property.
		/// </summary>
		/// <remarks>This is a duplicate or invalid property.</remarks>
		[EditorBrowsable(EditorBrowsableState.Never)]
		[Browsable(false)]
		public new  string FontFamily
		{
			get { return base.FontFamily; }
			set { base.FontFamily = value; }
		}
		/// <summary>
		/// Determines if the FontFamily property is to be serialized. This is a duplicate or invalid property.
		/// </summary>
		/// <returns>True if property is to be serialized otherwise false</returns>			
		/// <remarks>This is a duplicate or invalid property.</remarks>
		[EditorBrowsable(EditorBrowsableState.Never)]
		[Browsable(false)]
		protected new bool ShouldSerializeFontFamily()
		{
			return base.ShouldSerializeFontFamily();
		}
		/// <summary>
		/// Resets the FontFamily property back to its default value. This is a duplicate or invalid property.
		/// </summary>
		/// <remarks>This is a duplicate or invalid property.</remarks>
		[EditorBrowsable(EditorBrowsableState.Never)]
		[Browsable(false)]
		public new  void ResetFontFamily()
		{
			base.ResetFontFamily();
		}
		/// <summary>
		/// Gets or sets the FontSize. This is a duplicate or invalid property.
		/// </summary>
		/// <remarks>This is a duplicate or invalid property.</remarks>
		[EditorBrowsable(EditorBrowsableState.Never)]
		[Browsable(false)]
		public new  double FontSize
		{
			get { return base.FontSize; }
			set { base.FontSize = value; }
		}
		/// <summary>
		/// Determines if the FontSize property is to be serialized. This is a duplicate or invalid property.
		/// </summary>
		/// <returns>True if property is to be serialized otherwise false</returns>			
		/// <remarks>This is a duplicate or invalid property.</remarks>
		[EditorBrowsable(EditorBrowsableState.Never)]
		[Browsable(false)]
		protected new bool ShouldSerializeFontSize()
		{
			return base.ShouldSerializeFontSize();
		}
		/// <summary>
		/// Resets the FontSize property back to its default value. This is a duplicate or invalid property.
		/// </summary>
		/// <remarks>This is a duplicate or invalid property.</remarks>
		[EditorBrowsable(EditorBrowsableState.Never)]
		[Browsable(false)]
		public new  void ResetFontSize()
		{
			base.ResetFontSize();
		}
		/// <summary>
		/// Gets or sets the FontStyle. This is a duplicate or invalid property.
		/// </summary>
		/// <remarks>This is a duplicate or invalid property.</remarks>
		[EditorBrowsable(EditorBrowsableState.Never)]
		[Browsable(false)]
		public new  System.Drawing.FontStyle FontStyle
		{
			get { return base.FontStyle; }
			set { base.FontStyle = value; }
		}
		/// <summary>
		/// Determines if the FontStyle property is to be serialized. This is a duplicate or invalid property.
		/// </summary>
		/// <returns>True if property is to be serialized otherwise false</returns>			
		/// <remarks>This is a duplicate or invalid property.</remarks>
		[EditorBrowsable(EditorBrowsableState.Never)]
		[Browsable(false)]
		protected new bool ShouldSerializeFontStyle()
		{
			return base.ShouldSerializeFontStyle();
		}
		/// <summary>
		/// Resets the FontStyle property back to its default value. This is a duplicate or invalid property.
		/// </summary>
		/// <remarks>This is a duplicate or invalid property.</remarks>
		[EditorBrowsable(EditorBrowsableState.Never)]
		[Browsable(false)]
		public new  void ResetFontStyle()
		{
			base.ResetFontStyle();
		}

		#endregion //Duplicate properties
	}
}
