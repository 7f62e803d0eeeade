using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Infragistics.Win;

using Infragistics.Controls.Barcodes;
namespace Infragistics.Win.DataVisualization
{
	/// <summary>
	/// An UltraControl for rendering Interleaved 2 of 5 bar codes in a Windows Forms application.
	/// </summary>
	[UltraLicense("UltraInterleaved2Of5Barcode")]
	[LicenseProvider(typeof(UltraLicenseProvider))]
	[ToolboxBitmap(typeof(UltraInterleaved2Of5Barcode), "ToolboxBitmaps.CLR4.UltraInterleaved2Of5Barcode.png")]
	[Designer("Infragistics.Win.DataVisualization.Design.DVBaseControlDesigner, Infragistics4.Win.v17.2.Design, Version=17.2.20172.1000, Culture=neutral, PublicKeyToken=7dd5c3163f2cd0cb", typeof(System.ComponentModel.Design.IDesigner))]
	[ToolboxItem(true)]
	public class UltraInterleaved2Of5Barcode : GridBarcodeBase, IUltraLicensedComponent
	{
		#region Constructor
		private UltraLicense license = null;
		/// <summary>
		/// The public constructor builds its own XamInterleaved2Of5Barcode, so the internal
		/// constructor always receives an implementation of the matching type.
		/// </summary>
		public UltraInterleaved2Of5Barcode() : this(new XamInterleaved2Of5Barcode())
		{
		}
        internal UltraInterleaved2Of5Barcode(XamInterleaved2Of5Barcode impl)
            : base(impl)
		{
			// Obtain the license for this component.
			try
			{
				// Only FileNotFoundException is caught, which leaves license null; any other
				// exception, including LicenseException, escapes the constructor.
				this.license = LicenseManager.Validate(typeof(UltraInterleaved2Of5Barcode), this) as UltraLicense;
			}
				// If the file is not found, license will be left null.
			catch (System.IO.FileNotFoundException)
			{
			
			}

			// This must run after base(impl), because the Implementation cast reads the stored
			// _implementation.
			this.OnCreateImplementation();
		}
		#endregion // Constructor

		#region Properties
		#region Protected/Internal
		internal XamInterleaved2Of5Barcode Implementation
		{
			get
			{
                return (XamInterleaved2Of5Barcode)this._implementation;
			}
		}

		#endregion
		#endregion // Properties

		#region Methods
		#region ShouldGenerateChecksum

		/// <summary>
		/// Gets or sets whether a checksum is to be generated for the data provided.
		/// </summary>
		/// <remarks>
		/// The checksum is a 10-modulo algorithm, which computes a single digit which can then be appended to the string of symbols. Checksums help one determine whether the bar code was scanned correctly.
		/// </remarks>
		/// <value>True if a checksum is to be generated; otherwise false.</value>
		[LocalizedDescription("LD_UltraInterleaved2Of5Barcode_P_ShouldGenerateChecksum")]
		[LocalizedCategory("LC_Data")]
		public bool ShouldGenerateChecksum
		{
			get { return this.Implementation.ShouldGenerateChecksum; }
			set { this.Implementation.ShouldGenerateChecksum = value; }
		}

		/// <summary>
		/// Determines if the ShouldGenerateChecksum property is to be serialized.
		/// </summary>
		protected bool ShouldSerializeShouldGenerateChecksum()
		{
			// The default is false, so the property is serialized only when it is true;
			// ResetShouldGenerateChecksum must restore that same value.
			return this.ShouldGenerateChecksum;
		}

		/// <summary>
		/// Resets the ShouldGenerateChecksum property to its default value.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public void ResetShouldGenerateChecksum()
		{
			this.ShouldGenerateChecksum = false;
		}
		#endregion // ShouldGenerateChecksum

		#region ShowText

		/// <summary>
		/// Gets or sets whether the data used to generate the code is to be rendered as a string of text at the bottom of the bar code.
		/// </summary>
		[LocalizedDescription("LD_UltraInterleaved2Of5Barcode_P_ShowText")]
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
			// The default is false, so the property is serialized only when it is true.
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
			this.ResetShouldGenerateChecksum();

			// Both control-specific properties are reset before base.Reset restores the shared
			// ones.
			this.ResetShowText();

			// Let the base reset
			base.Reset();
		}

		#endregion // Reset
		#endregion // Methods
		#region IUltraLicensedComponent Members

		[LocalizedDescription("LD_UltraInterleaved2Of5Barcode_P_About")]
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
			
			// The proxy is sized before it is given to the implementation, so the first layout
			// uses the control's size.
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
			// The size is resent after handle creation to pick up any change in bounds since the
			// constructor ran.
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

		#endregion //Duplicate properties
	}
}
