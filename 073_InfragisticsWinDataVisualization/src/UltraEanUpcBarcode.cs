using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Infragistics.Win;

using Infragistics.Controls.Barcodes;
namespace Infragistics.Win.DataVisualization
{
	/// <summary>
	/// An UltraControl for rendering EAN/UPC bar codes in a Windows Forms application.
	/// </summary>
	[UltraLicense("UltraEanUpcBarcode")]
	[LicenseProvider(typeof(UltraLicenseProvider))]
	[ToolboxBitmap(typeof(UltraEanUpcBarcode), "ToolboxBitmaps.CLR4.UltraEanUpcBarcode.png")]
	[Designer("Infragistics.Win.DataVisualization.Design.DVBaseControlDesigner, Infragistics4.Win.v17.2.Design, Version=17.2.20172.1000, Culture=neutral, PublicKeyToken=7dd5c3163f2cd0cb", typeof(System.ComponentModel.Design.IDesigner))]
	[ToolboxItem(true)]
	public class UltraEanUpcBarcode : GridBarcodeBase, IUltraLicensedComponent
	{
		#region Constructor
		private UltraLicense license = null;
		/// <summary>
		/// The public constructor builds its own XamEanUpcBarcode, so every instance has an
		/// implementation before the license check and proxy setup run.
		/// </summary>
		public UltraEanUpcBarcode() : this(new XamEanUpcBarcode())
		{
		}
        internal UltraEanUpcBarcode(XamEanUpcBarcode impl)
            : base(impl)
		{
			// Obtain the license for this component.
			try
			{
				// Validate throws LicenseException when no valid license exists; only
				// FileNotFoundException is caught, so a missing file leaves license null while any
				// other failure escapes the constructor.
				this.license = LicenseManager.Validate(typeof(UltraEanUpcBarcode), this) as UltraLicense;
			}
				// If the file is not found, license will be left null.
			catch (System.IO.FileNotFoundException)
			{
			
			}

			// This must run after base(impl) has stored the implementation, because it reads
			// Implementation through the cast of _implementation.
			this.OnCreateImplementation();
		}
		#endregion // Constructor

		#region Properties
		#region CodeType

		/// <summary>
		/// Gets or sets a value that determines which EAN/UPC code type is to be rendered.
		/// </summary>
		[LocalizedDescription("LD_UltraEanUpcBarcode_P_CodeType")]
		[LocalizedCategory("LC_Data")]
		public EanUpcCodeType CodeType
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
			// Ean13 is the default, so only a different code type is written into designer code;
			// this has to agree with ResetCodeType.
			return this.CodeType != EanUpcCodeType.Ean13;
		}

		/// <summary>
		/// Resets the CodeType property to its default value.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public void ResetCodeType()
		{
			this.CodeType = EanUpcCodeType.Ean13;
		}
		#endregion // CodeType

		#region Protected/Internal
		internal XamEanUpcBarcode Implementation
		{
			get
			{
                // The cast holds because the only constructor passes a XamEanUpcBarcode to the
                // base.
                return (XamEanUpcBarcode)this._implementation;
			}
		}

		#endregion
		#endregion // Properties

		#region Methods

		#region ShowText

		/// <summary>
		/// Gets or sets whether the data used to generate the code is to be rendered as a string of text at the bottom of the bar code.
		/// </summary>
		[LocalizedDescription("LD_UltraEanUpcBarcode_P_ShowText")]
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
			// ShowText defaults to false, so the property is serialized only when it is true.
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

			// The control-specific values are reset first, and base.Reset runs last.
			this.ResetShowText();

			// Let the base reset
			base.Reset();
		}

		#endregion // Reset
		#endregion // Methods

		#region IUltraLicensedComponent Members

		[LocalizedDescription("LD_UltraEanUpcBarcode_P_About")]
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
		/// This property is null whenever the constructor caught FileNotFoundException.
		/// </summary>
		UltraLicense IUltraLicensedComponent.License
		{
			get { return this.license; }
		}

		#endregion

		#region CreateOwnerProxies

		private void OnCreateImplementation()
		{
			
			// The proxy is sized to the current bounds before it is handed to the implementation,
			// so the implementation starts from the control's size.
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
			// The size is pushed again once the handle exists, because Width and Height may have
			// changed since the constructor ran.
			this.Proxy.OnResize(this.Width, this.Height);
		}
		#endregion

		#endregion

		#region Duplicate properties

		/// <summary>
		/// Occurs when the text has changed. This is a duplicate or invalid event.
		/// </summary>
		/// <remarks>This is a duplicate or invalid event.</remarks>
		[Browsable(false)]
		[EditorBrowsable(EditorBrowsableState.Never)]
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

		#endregion //Duplicate properties
	}
}
