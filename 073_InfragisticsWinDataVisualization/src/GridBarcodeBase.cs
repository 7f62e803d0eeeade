using System;

using System.ComponentModel;
using Infragistics.Win.DataVisualization;
using Infragistics.Controls.Barcodes;
using Infragistics.Shared;
using Infragistics.Controls.Barcodes.VisualData;
using System.Security.Permissions;
using System.Drawing.Design;

namespace Infragistics.Win.DataVisualization
{
    #region GridBarcodeBase

    /// <summary>
    /// A type of <see cref="BarcodeBase"/> which visually represents it components with a grid of cells.
    /// </summary>
    public abstract class GridBarcodeBase : BarcodeBase
    {
        #region Constructor

        /// <summary>
        /// The wrapped grid barcode is handed to the base, which holds it in _implementation; every
        /// property here reads and writes through it rather than keeping its own state.
        /// </summary>
        internal GridBarcodeBase(XamGridBarcode impl)
            : base(impl)
        {
        }

        #endregion Constructor

        #region Base Overrides

        #region BarsFillMode

        /// <summary>
        /// Gets or sets the behavior when filling the bars in the barcode.  
        /// The default value is <see cref="Barcodes.BarsFillMode.FillSpace"/>.
        /// </summary>
        /// <seealso cref="Barcodes.BarsFillMode"/>
        [LocalizedDescription("LD_GridBarcodeBase_P_BarsFillMode")]
        [LocalizedCategory("LC_Appearance")]
        public BarsFillMode BarsFillMode
        {
            get
            {
                // The wrapper enum is cast to and from the Infragistics.Controls.Barcodes enum by
                // value, so both enums must keep the same member values.
                return (BarsFillMode)this.Implementation.BarsFillMode;
            }
            set
            {
                this.Implementation.BarsFillMode = (Infragistics.Controls.Barcodes.BarsFillMode)value;
            }
        }
        /// <summary>
        /// Returns whether the <see cref="BarsFillMode"/> property should be serialized.
        /// </summary>
        /// <returns>True if BarsFillMode should be serialized; false if not.</returns>
        protected bool ShouldSerializeBarsFillMode()
        {
            // Must agree with ResetBarsFillMode: the designer writes the property only when it
            // differs from FillSpace, so a different reset value would be lost on reload.
            return (this.BarsFillMode != Win.DataVisualization.BarsFillMode.FillSpace);
        }
        /// <summary>
        /// Resets the <see cref="BarsFillMode"/> property to its default state.
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Advanced)]
        public void ResetBarsFillMode()
        {
            this.BarsFillMode = Win.DataVisualization.BarsFillMode.FillSpace;
        }

        #endregion BarsFillMode

        #region Implementation

        /// <summary>
        /// Casts the base field each time; valid only because the constructor accepts nothing but
        /// an XamGridBarcode.
        /// </summary>
        internal XamGridBarcode Implementation
        {
            get { return (XamGridBarcode)this._implementation; }
        }

        #endregion Implementation

        #region WidthToHeightRatio

        /// <summary>
        /// Gets or sets the width to height ratio for bars.
        /// </summary>
        /// <value>The width to height ratio for bars.</value>
        [LocalizedDescription("LD_GridBarcodeBase_P_WidthToHeightRatio")]
        [LocalizedCategory("LC_Appearance")]
        public double WidthToHeightRatio
        {
            get
            {
                return this.Implementation.WidthToHeightRatio;
            }
            set
            {
                this.Implementation.WidthToHeightRatio = value;
            }
        }
        /// <summary>
        /// Returns whether the <see cref="WidthToHeightRatio"/> property should be serialized.
        /// </summary>
        /// <returns>True if WidthToHeightRatio should be serialized; false if not.</returns>
        protected bool ShouldSerializeWidthToHeightRatio()
        {
            // Equals on the double compares exactly, so a ratio like 3.0000001 is still written
            // out; 3 must match ResetWidthToHeightRatio.
            return (!this.WidthToHeightRatio.Equals(3d));
        }
        /// <summary>
        /// Resets the <see cref="WidthToHeightRatio"/> property to its default state.
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Advanced)]
        public void ResetWidthToHeightRatio()
        {
            this.WidthToHeightRatio = 3;
        }

        #endregion WidthToHeightRatio

        #region XDimension

        /// <summary>
        /// Gets or sets a value representing a measure of the width of a single bar element in inches. This is only used when BarsFillMode is set to LineWidth.
        /// </summary>
        [LocalizedCategory("LC_Appearance")]
        [LocalizedDescription("LD_GridBarcodeBase_P_XDimension")]
        public double XDimension
        {
            get
            {
                return this.Implementation.XDimension;
            }
            set
            {
                this.Implementation.XDimension = value;
            }
        }
        /// <summary>
        /// Returns whether the <see cref="XDimension"/> property should be serialized.
        /// </summary>
        /// <returns>True if XDimension should be serialized; false if not.</returns>
        protected bool ShouldSerializeXDimension()
        {
            // Exact comparison against 0.25, the same value ResetXDimension restores.
            return (!this.XDimension.Equals(0.25d));
        }
        /// <summary>
        /// Resets the <see cref="XDimension"/> property to its default state.
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Advanced)]
        public void ResetXDimension()
        {
            this.XDimension = 0.25d;
        }

        #endregion XDimension

        #endregion Base Overrides

        #region Methods

        #region ExportSerializedVisualData

        /// <summary>
        /// Exports visual data for the visual elements that make up this barcode instance.
        /// </summary>
        public string ExportSerializedVisualData()
        {
            // Both export methods return whatever the implementation has laid out at the time of
            // the call.
            return this.Implementation.ExportSerializedVisualData();
        }

        #endregion ExportSerializedVisualData

        #region ExportVisualData

        /// <summary>
        /// Gets an object representing the element instances that make up the visual representation of this <see cref="GridBarcodeBase"/>instance.
        /// </summary>
        public GridBarcodeVisualData ExportVisualData()
        {
            return this.Implementation.ExportVisualData();
        }

        #endregion ExportVisualData

        #region Reset

        /// <summary>
        /// Resets all of the properties on the <see cref="GridBarcodeBase"/> control to their default state.
        /// </summary>
        public override void Reset()
        {
            // Grid properties are reset first and the shared BarcodeBase properties last, so a
            // derived Reset only needs to call base.Reset once.
            this.ResetBarsFillMode();
            this.ResetWidthToHeightRatio();
            this.ResetXDimension();

            base.Reset();
        }

        #endregion Reset

        #endregion Methods
    }

    #endregion GridBarcodeBase
}
