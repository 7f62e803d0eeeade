using System;
using System.IO;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Drawing;
using System.Windows.Forms;

using IListSourceHelper = Infragistics.IListSourceHelper;
using IPositionCalculator = Infragistics.IPositionCalculator;
using Infragistics.Controls.Menus;
using Infragistics.Controls.Charts;
using Infragistics.Controls.Charts.Util;
using Infragistics.Shared;
using Infragistics.Controls.Primitives;

namespace Infragistics.Win.DataVisualization
{
	// *****************************************************************************
	// DataVisualization.Barcode UltraMaxiCodeBarcode
	// *****************************************************************************

	
	[ToolboxItem(true)]
	[ToolboxBitmap(typeof(UltraMaxiCodeBarcode), "ToolboxBitmaps.CLR4.UltraMaxiCodeBarcode.png")]
	[Designer("Infragistics.Win.DataVisualization.Design.DVBaseControlDesigner, Infragistics4.Win.v17.2.Design, Version=17.2.20172.1000, Culture=neutral, PublicKeyToken=7dd5c3163f2cd0cb", typeof(IDesigner))]
	[LicenseProvider(typeof(UltraLicenseProvider))]
	[UltraLicenseAttribute("UltraMaxiCodeBarcode")]
	public class UltraMaxiCodeBarcode 
		: BarcodeBase
		, IUltraLicensedComponent 
	{

		#region Member Variables

		/// <summary>
		/// Holds the validated license, or null when validation returned no UltraLicense or when
		/// the assembly load failed below; the explicit IUltraLicensedComponent.License property
		/// exposes this field.
		/// </summary>
		private UltraLicense license;

		#endregion //Member Variables


		#region Constructor

		/// <summary>
		/// Constructor
		/// </summary>
		public UltraMaxiCodeBarcode()
					: this(new Infragistics.Controls.Barcodes.XamMaxiCodeBarcode())
		{
		}

		/// <summary>
		/// Constructor
		/// </summary>
		internal UltraMaxiCodeBarcode(Infragistics.Controls.Barcodes.XamMaxiCodeBarcode impl)
					: base(impl)
		{
			// Validation runs before the implementation is wired up, so a license exception thrown
			// here aborts construction before any proxy exists.
			try
			{
				// The "as" cast leaves the field null, without throwing, when the provider returns
				// a license of another type.
				this.license = LicenseManager.Validate(typeof(UltraMaxiCodeBarcode), this) as UltraLicense;
			}
			catch (FileNotFoundException)
			{
				// We want the license validation exceptions to go through, so we are catching only the 
				// FileNotFoundException. This exception can be thrown when a customer is using an
				// evaluation version and is opening a project which has been developed with the full version.
				// since we are using reflection to load the full version assembly in order to prevent a hard dependency.
				// This way when the full version assembly is not present in the GAC, there will be a fallback to the 
				// evaluation version which is always present in the installed bits and we do not want to fail in this case.
			}

			// This has to run after base(impl) has stored the implementation, because
			// OnCreateImplementation reads it back through the Implementation property.
			this.OnCreateImplementation();

		}



		#endregion //Constructor

		#region Properties


		#region Country

		/// <summary>
		/// Gets/sets the identifier that specifies the four digit numeric country code of the destination country of the package and which conforms to the ISO 3166 standard.
		/// </summary>
		/// <value>Specifies an Int32.</value>
		[LocalizedDescription("LD_UltraMaxiCodeBarcode_P_Country")]
		[LocalizedCategory("LC_Data")]
		public Int32 Country
		{
			// Country is not stored on this control; every read and write goes straight to the
			// wrapped implementation, so its own range checks apply.
			get { return this.Implementation.Country; }
			set { this.Implementation.Country = value; }
		}
	
		/// <summary>
		/// Called by the deserialization engine to determine if the property should be serialized.
		/// </summary>
		protected bool ShouldSerializeCountry() { return this.Country != 0; }

		/// <summary>
		/// Called to reset the property to its initial value before serialization occurred. 
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public void ResetCountry() { this.Country = 0; }
	
		#endregion //Country

		#region Implementation
		/// <summary>
		/// The cast never fails for instances built through either constructor, since only a
		/// XamMaxiCodeBarcode is ever passed to the base.
		/// </summary>
		internal Infragistics.Controls.Barcodes.XamMaxiCodeBarcode Implementation
		{
			get
			{

				return (Infragistics.Controls.Barcodes.XamMaxiCodeBarcode)base._implementation;
			}
		}
		#endregion //Implementation

		#region Mode

		/// <summary>
		/// Gets/sets the mode of the barcode.
		/// </summary>
		/// <value>Specifies an ModeIndicator.</value>
		[LocalizedCategory("LC_Data")]
		[LocalizedDescription("LD_UltraMaxiCodeBarcode_P_Mode")]
		public Infragistics.Controls.Barcodes.ModeIndicator Mode
		{
			get { return this.Implementation.Mode; }
			set { this.Implementation.Mode = value; }
		}
	
		/// <summary>
		/// Called by the deserialization engine to determine if the property should be serialized.
		/// </summary>
		protected bool ShouldSerializeMode() { return this.Mode != default(Infragistics.Controls.Barcodes.ModeIndicator); }

		/// <summary>
		/// Called to reset the property to its initial value before serialization occurred. 
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public void ResetMode() { this.Mode = default(Infragistics.Controls.Barcodes.ModeIndicator); }
	
		#endregion //Mode

		#region PostalCode

		/// <summary>
		/// Gets/sets the destination postcode to be encoded. This applies to modes 2 (numeric), 3 (alphanumeric) or 4 (Alphabetic).
		/// </summary>
		/// <value>Specifies an string.</value>
		[LocalizedCategory("LC_Data")]
		[LocalizedDescription("LD_UltraMaxiCodeBarcode_P_PostalCode")]
		public string PostalCode
		{
			get { return this.Implementation.PostalCode; }
			set { this.Implementation.PostalCode = value; }
		}
	
		/// <summary>
		/// Called by the deserialization engine to determine if the property should be serialized.
		/// </summary>
		protected bool ShouldSerializePostalCode() { return this.PostalCode != null; }

		/// <summary>
		/// Called to reset the property to its initial value before serialization occurred. 
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public void ResetPostalCode() { this.PostalCode = null; }
	
		#endregion //PostalCode

		#region ServiceClass

		/// <summary>
		/// Gets/sets the three digit Class of Service of the package. If this input value is blank then the Class of Service will be '001' (standard delivery).
		/// </summary>
		/// <value>Specifies an Int32.</value>
		[LocalizedCategory("LC_Data")]
		[LocalizedDescription("LD_UltraMaxiCodeBarcode_P_ServiceClass")]
		public Int32 ServiceClass
		{
			get { return this.Implementation.ServiceClass; }
			set { this.Implementation.ServiceClass = value; }
		}
	
		/// <summary>
		/// Called by the deserialization engine to determine if the property should be serialized.
		/// </summary>
		protected bool ShouldSerializeServiceClass() { return this.ServiceClass != 0; }

		/// <summary>
		/// Called to reset the property to its initial value before serialization occurred. 
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public void ResetServiceClass() { this.ServiceClass = 0; }
	
		#endregion //ServiceClass

		#region Overrides

		/// <summary>
		/// Causes all the properties for this instance to be reset to its default value.
		/// </summary>
		public override void Reset()
		{
			// The properties specific to this barcode are cleared first, and base.Reset then
			// clears the inherited ones.
			this.ResetCountry();
			this.ResetMode();
			this.ResetPostalCode();
			this.ResetServiceClass();

			base.Reset();
		}
	
		#endregion //Overrides
	
		#region About
		/// <summary>
		/// Used to display about box. Should only appear within Designer Properties grid.
		/// </summary>
		[Editor(typeof(AboutDialogEditor), typeof(System.Drawing.Design.UITypeEditor))]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[LocalizedDescription("LD_UltraMaxiCodeBarcode_P_About")]
		[EditorBrowsable(EditorBrowsableState.Never)]
		[DesignOnly(true)]
		[LocalizedCategory("LC_Design")]
		[ParenthesizePropertyName(true)]
		public object About
		{
			// Always null; the property exists only so the designer can show the about-box editor
			// attached by the Editor attribute.
			get { return null; }
		}
		#endregion //About


		#endregion //Properties


		#region IUltraLicensedComponent


		/// <summary>
		/// Explicit implementation keeps License off the public surface; it returns null if
		/// validation did not yield an UltraLicense.
		/// </summary>
		UltraLicense IUltraLicensedComponent.License
		{
			get { return this.license; }
		}

		#endregion

		#region Methods

		#region Private

		/// <summary>
		/// Creates the GDI proxy, sizes it to the current bounds and hands it to the implementation
		/// as its container, so the implementation has a render target from construction onward.
		/// </summary>
		private void OnCreateImplementation()
		{
			this.Proxy = new GDIComponentProxy(this);

			// The size is pushed before ProvideContainer so the implementation never sees a proxy
			// with unknown dimensions.
			this.Proxy.OnResize(this.Width, this.Height);

			this.Implementation.ProvideContainer(this.Proxy);
		}

		#region OnHandleCreated

		/// <summary>
		/// Width and Height may have changed between construction and handle creation, so the proxy
		/// is resized again once the window exists.
		/// </summary>
		protected override void OnHandleCreated(EventArgs e)
		{
			base.OnHandleCreated(e);
			this.Proxy.OnResize(this.Width, this.Height);
		}

		#endregion  // OnHandleCreated

		#endregion //Private

		#endregion //Methods

		#region Interatcing with Base Members.

		#region Event Members.

		#region TextChanged

		/// <summary>
		/// Hidden from the designer and IntelliSense; this declaration shadows Control.TextChanged,
		/// so handlers attached through a reference typed as this class go to this event rather
		/// than the base one.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		[Browsable(false)]
		public new event EventHandler TextChanged;

		#region OnTextChanged
		/// <summary>
		/// Called when the <see cref="Text"/> changes.
		/// </summary>
		/// <param name="e">An <see cref="EventArgs"/> containing the event data.</param>

		[EditorBrowsable(EditorBrowsableState.Never)]
		protected override void OnTextChanged(EventArgs e)
		{
			// Kept as a pass-through so the base behavior is unchanged while the member is hidden
			// from browsing.
			base.OnTextChanged(e);
		}
		#endregion //OnTextChanged

		#endregion //TextChanged

		#endregion // Event Members.

		#region Property Members.

		#region FontBrush

		/// <summary>
		/// The inherited font members are re-declared with "new" only to hide them from the
		/// property grid and IntelliSense; each one still delegates to the base.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		[Browsable(false)]
		public new Brush FontBrush
		{
			get { return base.FontBrush; }
			set { base.FontBrush = value; }
		}

		[EditorBrowsable(EditorBrowsableState.Never)]
		[Browsable(false)]
		protected new bool ShouldSerializeFontBrush() { return base.ShouldSerializeFontBrush(); }


		/// <summary>
		/// Called to reset the property to its initial value before serialization occurred. 
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		[Browsable(false)]
		public new void ResetFontBrush() { base.ResetFontBrush();}

		#endregion //FontBrush

		#region FontFamily

		[EditorBrowsable(EditorBrowsableState.Never)]
		[Browsable(false)]
		public new string FontFamily
		{
			get { return base.FontFamily; }
			set { base.FontFamily = value; }
		}


		[EditorBrowsable(EditorBrowsableState.Never)]
		[Browsable(false)]
		protected new bool ShouldSerializeFontFamily() { return base.ShouldSerializeFontFamily(); }

		/// <summary>
		/// Called to reset the property to its initial value before serialization occurred. 
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		[Browsable(false)]
		public new void ResetFontFamily() { base.ResetFontFamily(); }

		#endregion //FontFamily

		#region FontSize

		[EditorBrowsable(EditorBrowsableState.Never)]
		[Browsable(false)]
		public new double FontSize
		{
			get { return base.FontSize; }
			set { base.FontSize = value; }
		}


		[EditorBrowsable(EditorBrowsableState.Never)]
		[Browsable(false)]
		protected new bool ShouldSerializeFontSize() { return base.ShouldSerializeFontSize(); }

		/// <summary>
		/// Called to reset the property to its initial value before serialization occurred. 
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		[Browsable(false)]
		public new void ResetFontSize() { base.ResetFontSize(); }

		#endregion //FontSize

		#region FontStyle

		[EditorBrowsable(EditorBrowsableState.Never)]
		[Browsable(false)]
		public new FontStyle FontStyle
		{
			get { return base.FontStyle; }
			set { base.FontStyle = value; }
		}

		[EditorBrowsable(EditorBrowsableState.Never)]
		[Browsable(false)]
		protected new bool ShouldSerializeFontStyle() { return base.ShouldSerializeFontStyle(); }

		/// <summary>
		/// Called to reset the property to its initial value before serialization occurred. 
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		[Browsable(false)]
		public new void ResetFontStyle() { base.ResetFontStyle(); }

		#endregion //FontStyle

		#endregion //Property Members

		#endregion //Interatcing with Base Members.
	}
}
