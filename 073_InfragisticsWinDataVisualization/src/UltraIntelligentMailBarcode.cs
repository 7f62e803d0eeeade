using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Infragistics.Controls.Barcodes;
using Infragistics.Win;

namespace Infragistics.Win.DataVisualization
{
	/// <summary>
	/// An UltraControl for rendering Intelligent Mail bar codes in a Windows Forms application.
	/// </summary>
	[ToolboxBitmap(typeof(UltraIntelligentMailBarcode), "ToolboxBitmaps.CLR4.UltraIntelligentMailBarcode.png")]
	[ToolboxItem(true)]
	[LicenseProvider(typeof(UltraLicenseProvider))]
	[Designer("Infragistics.Win.DataVisualization.Design.DVBaseControlDesigner, Infragistics4.Win.v17.2.Design, Version=17.2.20172.1000, Culture=neutral, PublicKeyToken=7dd5c3163f2cd0cb", typeof(System.ComponentModel.Design.IDesigner))]
	[UltraLicense("UltraIntelligentMailBarcode")]
	public class UltraIntelligentMailBarcode : GridBarcodeBase, IUltraLicensedComponent
	{
		#region Constructor
		private UltraLicense license = null;
		/// <summary>
		/// The public constructor builds its own XamIntelligentMailBarcode, so the internal
		/// constructor always receives an implementation of the matching type.
		/// </summary>
		public UltraIntelligentMailBarcode() : this(new XamIntelligentMailBarcode())
		{
		}
        internal UltraIntelligentMailBarcode(XamIntelligentMailBarcode impl)
            : base(impl)
		{
			// Obtain the license for this component.
			try
			{
				// Only FileNotFoundException is caught, which leaves license null; a
				// LicenseException thrown by Validate still propagates out of the constructor.
				this.license = LicenseManager.Validate(typeof(UltraIntelligentMailBarcode), this) as UltraLicense;
			}
				// If the file is not found, license will be left null.
			catch (System.IO.FileNotFoundException)
			{
			
			}

			// This must follow base(impl), because the Implementation cast depends on
			// _implementation having been set.
			this.OnCreateImplementation();
		}
		#endregion // Constructor

		#region Properties

		#region Protected/Internal
		internal XamIntelligentMailBarcode Implementation
		{
			get
			{
                // The cast holds because the only construction path passes a
                // XamIntelligentMailBarcode to the base.
                return (XamIntelligentMailBarcode)this._implementation;
			}
		}

		#endregion
		#endregion // Properties

		#region Methods

		#region Reset

		/// <summary>
		/// Resets all property values to default
		/// </summary>
		public override void Reset()
		{
			// This control adds no resettable properties of its own, so Reset only defers to the
			// base.
			base.Reset();
		}

		#endregion // Reset
		#endregion // Methods

		#region IUltraLicensedComponent Members

		[LocalizedDescription("LD_UltraIntelligentMailBarcode_P_About")]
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
			
			// The proxy is sized to the control's bounds before the implementation receives it as
			// its container.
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
			// The size is resent after handle creation, because Width and Height may differ from
			// their values during construction.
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
			// This member is hidden from the designer and editor but still forwards to the base,
			// so the font values still exist and can be set from code.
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
			// Serialization is still decided by the base, so hiding this member does not stop
			// existing values from being written.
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
