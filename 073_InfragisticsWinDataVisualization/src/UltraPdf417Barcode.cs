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
	// DataVisualization.Barcode UltraPdf417Barcode
	// *****************************************************************************

	/// <summary> 
	/// Displays a PDF417 barcode.
	/// </summary>
	[ToolboxItem(true)]
	[ToolboxBitmap(typeof(UltraPdf417Barcode), "ToolboxBitmaps.CLR4.UltraPdf417Barcode.png")]
	[Designer("Infragistics.Win.DataVisualization.Design.DVBaseControlDesigner, Infragistics4.Win.v17.2.Design, Version=17.2.20172.1000, Culture=neutral, PublicKeyToken=7dd5c3163f2cd0cb", typeof(IDesigner))]
	[LicenseProvider(typeof(UltraLicenseProvider))]
	[UltraLicenseAttribute("UltraPdf417Barcode")]
	public class UltraPdf417Barcode 
		: GridBarcodeBase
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
		public UltraPdf417Barcode()
					: this(new Infragistics.Controls.Barcodes.XamPdf417Barcode())
		{
		}

		/// <summary>
		/// Constructor
		/// </summary>
		internal UltraPdf417Barcode(Infragistics.Controls.Barcodes.XamPdf417Barcode impl)
					: base(impl)
		{
			// Only FileNotFoundException is swallowed; any other exception thrown by license
			// validation propagates out of the constructor.
			try
			{
				this.license = LicenseManager.Validate(typeof(UltraPdf417Barcode), this) as UltraLicense;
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

			// This runs after base(impl), so the Implementation cast below sees the
			// XamPdf417Barcode passed in.
			this.OnCreateImplementation();

		}



		#endregion //Constructor

		#region Properties


		#region AspectRatio

		/// <summary>
		/// Gets/sets the aspect ratio of the encoded barcode.
		/// </summary>
		/// <value>Specifies an Nullable&lt;Double&gt;.</value>
		[LocalizedCategory("LC_Appearance")]
		[LocalizedDescription("LD_UltraPdf417Barcode_P_AspectRatio")]
		public Nullable<double> AspectRatio
		{
			// Null means no explicit aspect ratio is requested; values go to the implementation
			// unchanged, so its own validation applies.
			get { return this.Implementation.AspectRatio; }
			set { this.Implementation.AspectRatio = value; }
		}
	
		/// <summary>
		/// Called by the deserialization engine to determine if the property should be serialized.
		/// </summary>
		protected bool ShouldSerializeAspectRatio() { return this.AspectRatio != null; }

		/// <summary>
		/// Called to reset the property to its initial value before serialization occurred. 
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public void ResetAspectRatio() { this.AspectRatio = null; }
	
		#endregion //AspectRatio

		#region Columns

		/// <summary>
		/// Gets/sets the number of columns in the encoded barcode.
		/// </summary>
		/// <value>Specifies an Nullable&lt;Int32&gt;.</value>
		[LocalizedDescription("LD_UltraPdf417Barcode_P_Columns")]
		[LocalizedCategory("LC_Appearance")]
		public Nullable<Int32> Columns
		{
			// Null leaves the column count to the implementation; any number is passed through
			// as-is.
			get { return this.Implementation.Columns; }
			set { this.Implementation.Columns = value; }
		}
	
		/// <summary>
		/// Called by the deserialization engine to determine if the property should be serialized.
		/// </summary>
		protected bool ShouldSerializeColumns() { return this.Columns != null; }

		/// <summary>
		/// Called to reset the property to its initial value before serialization occurred. 
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public void ResetColumns() { this.Columns = null; }
	
		#endregion //Columns

		#region EncodingMode

		/// <summary>
		/// Gets/sets the compaction mode of this barcode. 
		/// </summary>
		/// <value>Specifies an CompactionMode.</value>
		[LocalizedCategory("LC_Data")]
		[LocalizedDescription("LD_UltraPdf417Barcode_P_EncodingMode")]
		public Infragistics.Controls.Barcodes.CompactionMode EncodingMode
		{
			get { return this.Implementation.EncodingMode; }
			set { this.Implementation.EncodingMode = value; }
		}
	
		/// <summary>
		/// Called by the deserialization engine to determine if the property should be serialized.
		/// </summary>
		protected bool ShouldSerializeEncodingMode() { return this.EncodingMode != Infragistics.Controls.Barcodes.CompactionMode.Unspecified; }

		/// <summary>
		/// Called to reset the property to its initial value before serialization occurred. 
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public void ResetEncodingMode() { this.EncodingMode = Infragistics.Controls.Barcodes.CompactionMode.Unspecified; }
	
		#endregion //EncodingMode

		#region ErrorCorrectionLevel

		/// <summary>
		/// Gets/sets the error correction level of this barcode. 
		/// </summary>
		/// <value>
		/// <para>Level8 400 L7  + 400 cw / 50% level (8)</para>
		/// <para>Level7   470 L6  + 250 cw / 25% level (7)</para>
		/// <para>Level6  510 L5  + 125 cw / 12.5% level (6)</para>
		/// <para>Level5  550 L4  + 125 cw /  6.3% level (5)</para>
		/// <para>Level4  650 L3  + 125 cw /  3.1% level (4)</para>
		/// <para>Level3  750 L2  + 125 cw /  1.5% level (3)</para>
		/// <para>Level2  900 L1  + 125 cw /  0.8% level (2)</para>
		/// <para>Level1 1100 L0 + 125 cw /  0.4% level (1)</para>
		/// <para>Level0 1300 - / none  / (0)</para>
		/// </value>
		[LocalizedDescription("LD_UltraPdf417Barcode_P_ErrorCorrectionLevel")]
		[LocalizedCategory("LC_Data")]
		public Infragistics.Controls.Barcodes.Pdf417ErrorCorrectionLevel ErrorCorrectionLevel
		{
			get { return this.Implementation.ErrorCorrectionLevel; }
			set { this.Implementation.ErrorCorrectionLevel = value; }
		}
	
		/// <summary>
		/// Called by the deserialization engine to determine if the property should be serialized.
		/// </summary>
		protected bool ShouldSerializeErrorCorrectionLevel() { return this.ErrorCorrectionLevel != Infragistics.Controls.Barcodes.Pdf417ErrorCorrectionLevel.Level0; }

		/// <summary>
		/// Called to reset the property to its initial value before serialization occurred. 
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public void ResetErrorCorrectionLevel() { this.ErrorCorrectionLevel = Infragistics.Controls.Barcodes.Pdf417ErrorCorrectionLevel.Level0; }
	
		#endregion //ErrorCorrectionLevel

		#region Implementation
		/// <summary>
		/// The cast holds because the only constructors pass a XamPdf417Barcode to the base.
		/// </summary>
		internal Infragistics.Controls.Barcodes.XamPdf417Barcode Implementation
		{
			get
			{

				return (Infragistics.Controls.Barcodes.XamPdf417Barcode)base._implementation;
			}
		}
		#endregion //Implementation

		#region Rows

		/// <summary>
		/// Gets/sets the minimum number of rows in the encoded barcode.
		/// </summary>
		/// <value>Specifies an Nullable&lt;Int32&gt;.</value>
		[LocalizedDescription("LD_UltraPdf417Barcode_P_Rows")]
		[LocalizedCategory("LC_Appearance")]
		public Nullable<Int32> Rows
		{
			// Per the summary this is a minimum row count, not an exact one; null leaves it unset.
			get { return this.Implementation.Rows; }
			set { this.Implementation.Rows = value; }
		}
	
		/// <summary>
		/// Called by the deserialization engine to determine if the property should be serialized.
		/// </summary>
		protected bool ShouldSerializeRows() { return this.Rows != null; }

		/// <summary>
		/// Called to reset the property to its initial value before serialization occurred. 
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public void ResetRows() { this.Rows = null; }
	
		#endregion //Rows

		#region UseMinimumErrorCorrectionLevel

		/// <summary>
		/// Gets/sets whether the minimum error correction level is used.
		/// </summary>
		[LocalizedDescription("LD_UltraPdf417Barcode_P_UseMinimumErrorCorrectionLevel")]
		[LocalizedCategory("LC_Data")]
		public bool UseMinimumErrorCorrectionLevel
		{
			get { return this.Implementation.UseMinimumErrorCorrectionLevel; }
			set { this.Implementation.UseMinimumErrorCorrectionLevel = value; }
		}
	
		/// <summary>
		/// Called by the deserialization engine to determine if the property should be serialized.
		/// </summary>
		protected bool ShouldSerializeUseMinimumErrorCorrectionLevel() { return this.UseMinimumErrorCorrectionLevel; }

		/// <summary>
		/// Called to reset the property to its initial value before serialization occurred. 
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public void ResetUseMinimumErrorCorrectionLevel() { this.UseMinimumErrorCorrectionLevel = false; }
	
		#endregion //UseMinimumErrorCorrectionLevel

		#region Overrides

		/// <summary>
		/// Causes all the properties for this instance to be reset to its default value.
		/// </summary>
		public override void Reset()
		{
			// The reset order follows the property regions; each call writes its unset value
			// (null, Unspecified, Level0 or false) before base.Reset clears the inherited state.
			this.ResetAspectRatio();
			this.ResetColumns();
			this.ResetEncodingMode();
			this.ResetErrorCorrectionLevel();
			this.ResetRows();
			this.ResetUseMinimumErrorCorrectionLevel();

			base.Reset();
		}
	
		#endregion //Overrides
	
		#region About
		/// <summary>
		/// Used to display about box. Should only appear within Designer Properties grid.
		/// </summary>
		[Editor(typeof(AboutDialogEditor), typeof(System.Drawing.Design.UITypeEditor))]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[LocalizedDescription("LD_UltraPdf417Barcode_P_About")]
		[EditorBrowsable(EditorBrowsableState.Never)]
		[DesignOnly(true)]
		[LocalizedCategory("LC_Design")]
		[ParenthesizePropertyName(true)]
		public object About
		{
			// Always null; the value is never used, and the Editor attribute supplies the about
			// box in the designer.
			get { return null; }
		}
		#endregion //About


		#endregion //Properties


		#region IUltraLicensedComponent


		/// <summary>
		/// Returns null when validation produced no UltraLicense or was skipped because of a
		/// FileNotFoundException.
		/// </summary>
		UltraLicense IUltraLicensedComponent.License
		{
			get { return this.license; }
		}

		#endregion

		#region Methods

		#region Private

		/// <summary>
		/// Builds the proxy, sizes it to the current control bounds and then gives it to the
		/// implementation, so the implementation never gets an unsized container.
		/// </summary>
		private void OnCreateImplementation()
		{
			this.Proxy = new GDIComponentProxy(this);

			this.Proxy.OnResize(this.Width, this.Height);

			this.Implementation.ProvideContainer(this.Proxy);
		}

		#region OnHandleCreated

		/// <summary>
		/// Bounds set before the handle existed are pushed to the proxy again once the window
		/// handle is created.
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
		/// Shadows Control.TextChanged and hides it; the text is not a barcode setting on this
		/// control.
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
			base.OnTextChanged(e);
		}
		#endregion //OnTextChanged

		#endregion //TextChanged

		#endregion // Event Members.

		#region Property Members.

		#region FontBrush

		/// <summary>
		/// Hidden font members still forward to the base class, so values set in code keep working;
		/// only their visibility in browsing and the designer changes.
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

		[EditorBrowsable(EditorBrowsableState.Never)]
		[Browsable(false)]
		public new void ResetFontBrush() { base.ResetFontBrush(); }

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
