/*
 * An abstract barcode control that keeps appearance, data, stretch and pixel-scaling settings and
 * hands drawing and scheduling to a XamBarcodeView. The constructor builds the view through
 * CreateView, stores it through OnViewCreated and only then calls OnInit, so View is assigned
 * before the view initialises. Changes to brushes, font, stretch, viewport or data make the view
 * schedule an arrange. ArrangeBarcode then validates the data, putting in fake data in design
 * mode, and either shows an error message or hides it. Error text goes to the view's error
 * TextBlock when one exists; otherwise it is held in PropertyExceptionString and raised as an
 * ArgumentException on the next invalid arrange.
 */
using System;
using Infragistics.Portable.Graphics.Media;
using Infragistics.Controls.Barcodes.VisualData;
using System.Windows.Media;
using Infragistics.Portable;
using Infragistics.Portable.Components;
using Infragistics.Portable.Components.UI;
using Infragistics.Portable.Components.UI.Controls;
using Infragistics.Portable.Components.UI.Layouts;
using Infragistics.Portable.Primitives;
using Infragistics.Portable.Primitives.Collections;
using Infragistics.Portable.Runtime;
using Infragistics.Portable.VisualData;
using Infragistics.Win.DataVisualization;

namespace Infragistics.Controls.Barcodes
{
	[Widget("QRCodeBarcode")]
	[XamWrapperWidget("XamBarcode")]
	[WidgetElement]
	[WfWidgetDescription(true)]
	[XamAndroidWidget("BarcodeView")]
	[XamiOSWidget("BarcodeView")]
	[WFWidget("BarcodeBase")]
	[XamWrapper]
	internal abstract class XamBarcode : Control, IWidgetInternalObject
	{
		/// <summary>
		/// NaN means no ratio was requested; OnPropertyChanged then makes the actual ratio 1.0.
		/// </summary>
		private double _pixelScalingRatio = double.NaN;
		/// <summary>
		/// Effective ratio passed on to the view, derived from PixelScalingRatio by clamping.
		/// </summary>
		private double _actualPixelScalingRatio = 1;

		/// <summary>
		/// CreateView and OnViewCreated are virtual and are called from this base constructor, so
		/// overrides run before the derived constructor body.
		/// </summary>
		protected XamBarcode()
		{
			// The viewport stays empty until layout assigns one through the Viewport setter.
			this._viewport = Rect.Empty;

			XamBarcodeView view = this.CreateView();
			this.OnViewCreated(view);
			view.OnInit();
		}

		internal BarcodeBase ExternalObject;

		internal abstract BarcodeBase CreateExternalObject();

		object IWidgetInternalObject.ExternalObject
		{
			get
			{
				// The newly created external object is returned but not stored in the field, so
				// each read while the field is null builds a fresh one.
				return this.ExternalObject ?? this.CreateExternalObject();
			}
		}

		private const string RootGridName = "RootGrid";
		private const string ErrorTextBlockName = "ErrorTextBlock";

		private bool layoutUpdated;
		/// <summary>
		/// Set to true at the end of OnDataChanged, once DataChanged has been raised.
		/// </summary>
		private bool isDataChanged;

		/// <summary>
		/// While true, OnDataChanged stops after updating IsDataFake, so ArrangeBarcode's own
		/// writes of fake data neither schedule another arrange nor raise DataChanged.
		/// </summary>
		private bool _suspendDataUpdates = false;

		private bool SuspendDataUpdates
		{
			get { return this._suspendDataUpdates; } set { this._suspendDataUpdates = value; }
		}

		/// <summary>
		/// True while Data holds design-time fake data, so the next design-mode arrange may replace
		/// it again. Non-empty real data, or any arrange outside design mode, clears it.
		/// </summary>
		private bool _isDataFake = false;

		private bool IsDataFake
		{
			get { return this._isDataFake; } set { this._isDataFake = value; }
		}

		/// <summary>
		/// Set by ErrorMessage(string) when the view has no error TextBlock. ArrangeBarcode uses it
		/// once and then resets it to empty.
		/// </summary>
		private string _propertyExceptionString;

		internal string PropertyExceptionString
		{
			get { return this._propertyExceptionString; } set { this._propertyExceptionString = value; }
		}

		/// <summary>
		/// Set to false by ErrorMessage and to true by ClearWarnings.
		/// </summary>
		private bool _isValid;
		[WFWidgetDesignTimeHidden]
		public bool IsValid
		{
			get { return this._isValid; }
			internal set
			{
				if (value != this._isValid)
					this._isValid = value;
			}
		}



		#region DependencyProperty BackingBrush

		/// <summary>
		/// Each brush callback passes its property name to OnPropertyChanged. For brushes, this
		/// causes both OnBrushChanged and ScheduleArrange on the view.
		/// </summary>
		public static readonly DependencyProperty BackingBrushProperty = DependencyProperty.Register(BackingBrushPropertyName, typeof(Brush), typeof(XamBarcode), new PropertyMetadata(null, (o, e) => ((XamBarcode)o).OnPropertyChanged(XamBarcode.BackingBrushPropertyName, e.OldValue, e.NewValue)));

		internal const string BackingBrushPropertyName = "BackingBrush";

		[WFWidgetCategory("Appearance")]
		public Brush BackingBrush
		{
			get { return (Brush)GetValue(BackingBrushProperty); }
			set { SetValue(BackingBrushProperty, value); }
		}

		#endregion //BackingBrush

		#region DependencyProperty BackingOutline

		public static readonly DependencyProperty BackingOutlineProperty = DependencyProperty.Register(BackingOutlinePropertyName, typeof(Brush), typeof(XamBarcode), new PropertyMetadata(null, (o, e) => ((XamBarcode)o).OnPropertyChanged(XamBarcode.BackingOutlinePropertyName, e.OldValue, e.NewValue)));

		internal const string BackingOutlinePropertyName = "BackingOutline";

		[WFWidgetCategory("Appearance")]
		public Brush BackingOutline
		{
			get { return (Brush)GetValue(BackingOutlineProperty); }
			set { SetValue(BackingOutlineProperty, value); }
		}

		#endregion //BackingOutline

		#region DependencyProperty BackingStrokeThickness

		/// <summary>
		/// Defaults to 0.0, so the backing draws no outline stroke until a thickness is set.
		/// </summary>
		public static readonly DependencyProperty BackingStrokeThicknessProperty = DependencyProperty.Register(BackingStrokeThicknessPropertyName, typeof(Double), typeof(XamBarcode), new PropertyMetadata(0.0, (o, e) => ((XamBarcode)o).OnPropertyChanged(XamBarcode.BackingStrokeThicknessPropertyName, e.OldValue, e.NewValue)));

		internal const string BackingStrokeThicknessPropertyName = "BackingStrokeThickness";

		[WidgetDefaultNumber(0.0)]
		[WFWidgetCategory("Appearance")]
		public Double BackingStrokeThickness
		{
			get { return (Double)GetValue(BackingStrokeThicknessProperty); }
			set { SetValue(BackingStrokeThicknessProperty, value); }
		}

		#endregion //BackingStrokeThickness

		#region DependencyProperty BarBrush

		public static readonly DependencyProperty BarBrushProperty = DependencyProperty.Register(BarBrushPropertyName, typeof(Brush), typeof(XamBarcode), new PropertyMetadata(null, (o, e) => ((XamBarcode)o).OnPropertyChanged(XamBarcode.BarBrushPropertyName, e.OldValue, e.NewValue)));

		internal const string BarBrushPropertyName = "BarBrush";

		[WFWidgetCategory("Appearance")]
		public Brush BarBrush
		{
			get { return (Brush)GetValue(BarBrushProperty); }
			set { SetValue(BarBrushProperty, value); }
		}

		#endregion //BarBrush

		#region DependencyProperty FontBrush

		public static readonly DependencyProperty FontBrushProperty = DependencyProperty.Register(FontBrushPropertyName, typeof(Brush), typeof(XamBarcode), new PropertyMetadata(null, (o, e) => ((XamBarcode)o).OnPropertyChanged(XamBarcode.FontBrushPropertyName, e.OldValue, e.NewValue)));

		internal const string FontBrushPropertyName = "FontBrush";

		[JAVASuppressWidgetMember]
		[WFWidgetCategory("Appearance")]
		public Brush FontBrush
		{
			get { return (Brush)GetValue(FontBrushProperty); }
			set { SetValue(FontBrushProperty, value); }
		}

		#endregion //FontBrush

		#region DependencyProperty Font

		/// <summary>
		/// The string is turned into a FontInfo by GetFontInfo through FontUtil.ToFontInfo.
		/// </summary>
		public static readonly DependencyProperty FontProperty = DependencyProperty.Register(FontPropertyName, typeof(string), typeof(XamBarcode), new PropertyMetadata(null, (o, e) => ((XamBarcode)o).OnPropertyChanged(XamBarcode.FontPropertyName, e.OldValue, e.NewValue)));

		internal const string FontPropertyName = "Font";

		[WidgetFontProperty("", XamBarcode.FontPropertyName, "Verdana", 12.0, false, false)]
		[JAVASuppressWidgetMember]
		[XamSuppressWidgetMember]
		public string Font
		{
			get { return (string)GetValue(FontProperty); }
			set { SetValue(FontProperty, value); }
		}

		#endregion //Font

		/// <summary>
		/// Two switches run one after the other. The first tells the view which of the three
		/// brushes changed. The second schedules re-layout or a restyle. Setting
		/// ActualPixelScalingRatio here calls back into this method with the actual-ratio name, and
		/// that call notifies the view.
		/// </summary>
		private void OnPropertyChanged(string propertyName, object oldValue, object newValue)
		{
			switch (propertyName)
			{
				case XamBarcode.BackingBrushPropertyName:
				case XamBarcode.BackingOutlinePropertyName:
				case XamBarcode.BarBrushPropertyName:
					this.View.OnBrushChanged(propertyName, oldValue, newValue);
					break;
			}

			switch (propertyName)
			{
				case XamBarcode.PixelScalingRatioPropertyName:
					// When the clamped request is NaN, for example the unset default, the actual
					// ratio falls back to 1.0 rather than passing NaN on to the view.
					if (double.IsNaN(DeviceUtils.ClampPixelScalingRatio(this.PixelScalingRatio)))
					{
						this.ActualPixelScalingRatio = 1.0;
						break;
					}
					this.ActualPixelScalingRatio = DeviceUtils.ClampPixelScalingRatio(this.PixelScalingRatio);
					break;

				case XamBarcode.ActualPixelScalingRatioPropertyName:
					this.View.PixelScalingRatioChanged();
					break;

				case XamBarcode.BackingBrushPropertyName:
				case XamBarcode.BackingOutlinePropertyName:
				case XamBarcode.BackingStrokeThicknessPropertyName:
				case XamBarcode.BarBrushPropertyName:
					this.View.ScheduleArrange();
					break;

				case XamBarcode.FontBrushPropertyName:
				case XamBarcode.FontPropertyName:
					this.View.UpdateStyle();
					this.View.ScheduleArrange();
					break;
			}
		}

		/// <summary>
		/// The setter schedules an arrange only when the new rectangle differs from the old one by
		/// Equals, so assigning the same rectangle again does nothing.
		/// </summary>
		protected internal Rect Viewport
		{
			get { return this._viewport; }
			set
			{
				var oldValue = this._viewport;
				this._viewport = value;
				
				if (!oldValue.Equals(this._viewport))
					this.OnViewportChanged(oldValue, this._viewport);
			}
		}

		private void OnViewportChanged(Rect oldViewport, Rect newViewport)
		{
			this.View.ScheduleArrange();
		}

		/// <summary>
		/// A plain field-backed property, not a dependency property. Every set runs
		/// OnPropertyChanged, even when the value is unchanged.
		/// </summary>
		[XamWPSuppressWidgetMember]
		[WidgetDefaultNumber(double.NaN)]
		[WFSuppressWidgetMember]
		public double PixelScalingRatio
		{
			get { return this._pixelScalingRatio; }
			set
			{
				double oldValue = this._pixelScalingRatio;
				this._pixelScalingRatio = value;
				this.OnPropertyChanged(PixelScalingRatioPropertyName, oldValue, this._pixelScalingRatio);
			}
		}
		internal const string PixelScalingRatioPropertyName = "PixelScalingRatio";

		[DontObfuscate]
		internal virtual XamBarcodeView View { get; set; }

		/// <summary>
		/// Like PixelScalingRatio, every set notifies the view through OnPropertyChanged, even when
		/// the value is unchanged.
		/// </summary>
		[WidgetDefaultNumber(1.0)]
		protected internal double ActualPixelScalingRatio
		{
			get { return this._actualPixelScalingRatio; }
			set
			{
				double oldValue = this._actualPixelScalingRatio;
				this._actualPixelScalingRatio = value;
				this.OnPropertyChanged(ActualPixelScalingRatioPropertyName, oldValue, this._actualPixelScalingRatio);
			}
		}
		internal const string ActualPixelScalingRatioPropertyName = "ActualPixelScalingRatio";

		#region DependencyProperty Data
		[WFWidgetCategory("Data")]
		[WidgetDefaultString("")]
		public string Data
		{
			get { return (string)GetValue(DataProperty); }
			set { SetValue(DataProperty, value); }
		}

		/// <summary>
		/// Defaults to an empty string, which the base ValidateData treats as invalid.
		/// </summary>
		public static readonly DependencyProperty DataProperty = DependencyProperty.Register("Data", typeof(string), typeof(XamBarcode), new PropertyMetadata(string.Empty, XamBarcode.OnDataChanged));

		private static void OnDataChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
		{
			((XamBarcode)d).OnDataChanged((string)e.OldValue, (string)e.NewValue);
		}

		/// <summary>
		/// The fake-data flag is cleared before the suspend check, so real data set during a
		/// suspended update still counts as real. The arrange is scheduled before DataChanged is
		/// raised.
		/// </summary>
		private void OnDataChanged(string oldValue, string newValue)
		{
			if (!string.IsNullOrEmpty(newValue))
				this.IsDataFake = false;

			if (this.SuspendDataUpdates)
				return;

			this.View.ScheduleArrange();

			if (DataChanged != null)
			{
				DataChanged(this, new DataChangedEventArgs(newValue));
			}

			this.isDataChanged = true;
		}

		#endregion //Data

		#region DependencyProperty ErrorMessageText
		[WidgetDefaultString("")]
		[WFWidgetCategory("Data")]
		public string ErrorMessageText
		{
			get { return (string)GetValue(ErrorMessageTextProperty); }
			set { SetValue(ErrorMessageTextProperty, value); }
		}

		/// <summary>
		/// Identifies the <see cref="XamBarcode.ErrorMessageText"/> dependency property.
		/// </summary>
		public static readonly DependencyProperty ErrorMessageTextProperty = DependencyProperty.Register("ErrorMessageText", typeof(string), typeof(XamBarcode), new PropertyMetadata(null, XamBarcode.OnErrorMessageTextChanged));

		private static void OnErrorMessageTextChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
		{
			((XamBarcode)d).OnErrorMessageTextChanged((string)e.OldValue, (string)e.NewValue);
		}

		/// <summary>
		/// Intentionally empty. ArrangeBarcode reads ErrorMessageText directly when it builds an
		/// error.
		/// </summary>
		private void OnErrorMessageTextChanged(string oldValue, string newValue)
		{

		}

		#endregion //ErrorMessageText

		#region DependencyProperty Stretch

		[WidgetDefaultString("uniform")]
		[WFWidgetCategory("Appearance")]
		public Stretch Stretch
		{
			get { return (Stretch)GetValue(StretchProperty); }
			set { SetValue(StretchProperty, value); }
		}

		/// <summary>
		/// Defaults to Uniform. Any change schedules a new arrange on the view.
		/// </summary>
		public static readonly DependencyProperty StretchProperty = DependencyProperty.Register("Stretch", typeof(Stretch), typeof(XamBarcode), new PropertyMetadata(Stretch.Uniform, XamBarcode.OnStretchChanged));

		private static void OnStretchChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
		{
			((XamBarcode)d).OnStretchChanged((Stretch)e.OldValue, (Stretch)e.NewValue);
		}

		protected virtual void OnStretchChanged(Stretch oldValue, Stretch newValue)
		{
			this.View.ScheduleArrange();
		}

		#endregion //Stretch

		/// <summary>
		/// The SR instance is created on first use and reused for the resource lookups
		/// "ErrorMessageText" and "WarningString".
		/// </summary>
		internal SR SRP
		{
			get
			{
				if (this._sr == null)
					this._sr = new SR();
				return this._sr;
			}
		}

		/// <summary>
		/// Validation runs first. In design mode, when Data is empty or still fake, fake data
		/// replaces it with updates suspended, and validation runs again on that data.
		/// </summary>
		protected internal virtual void ArrangeBarcode()
		{
			bool isValid = this.ValidateParameters();

			if (this.IsDesignMode)
			{
				this.SuspendDataUpdates = true;
				if (string.IsNullOrEmpty(this.Data) || this.IsDataFake)
				{
					this.Data = this.GetDesignTimeFakeData();
					this.IsDataFake = true;

					isValid = this.ValidateParameters();
				}
				this.SuspendDataUpdates = false;
			}
			else
			{
				this.IsDataFake = false;
			}

			if (!isValid)
			{
				Exception e_ = null;
				// A pending property exception takes priority. Otherwise ErrorMessageText is used;
				// only a null value falls back to the resource string, so an empty string is shown
				// as is.
				if (string.IsNullOrEmpty(this.PropertyExceptionString))
				{
					string errorMessage = this.ErrorMessageText;
					if (this.ErrorMessageText == null)
					{
						errorMessage = this.SRP.GetString("ErrorMessageText");
					}
					e_ = new Exception(errorMessage);
				}
				else
				{

					// The stored message is cleared after use, so the next invalid arrange reverts
					// to the generic error text.
					e_ = new ArgumentException(this.PropertyExceptionString);
					this.PropertyExceptionString = string.Empty;
				}
				this.ErrorMessage(e_);
			}
			else
				this.ClearWarnings();
		}

		private SR _sr;

		/// <summary>
		/// Marks the control invalid and shows the text in the view's error TextBlock. Without a
		/// TextBlock, the text is kept for ArrangeBarcode to raise later.
		/// </summary>
		internal void ErrorMessage(string errorMessage)
		{
			this.IsValid = false;

			TextBlock errorTextBlock = this.View.GetErrorTextBlock();
			if (errorTextBlock != null)
			{
				errorTextBlock.Text = errorMessage;
				errorTextBlock.Visibility = Infragistics.Portable.Components.UI.Visibility.Visible;
			}
			else
			{
				this.PropertyExceptionString = errorMessage;
			}
		}

		/// <summary>
		/// Marks the control valid and collapses the error TextBlock if the view has one.
		/// </summary>
		internal void ClearWarnings()
		{
			this.IsValid = true;

			TextBlock errorTextBlock = this.View.GetErrorTextBlock();
			if (errorTextBlock != null)
				errorTextBlock.Visibility = Infragistics.Portable.Components.UI.Visibility.Collapsed;
		}

		/// <summary>
		/// The base rule accepts any non-empty string. Derived barcodes can override it with
		/// format-specific checks.
		/// </summary>
		protected virtual bool ValidateData(string data)
		{
			return !string.IsNullOrEmpty(data);
		}

		/// <summary>
		/// Derived classes can add checks on other parameters. ArrangeBarcode relies only on the
		/// boolean result.
		/// </summary>
		protected virtual bool ValidateParameters()
		{
			return this.ValidateData(this.Data);
		}

		#region Events

		#region ErrorMessageDisplaying

		public event EventHandler<ErrorMessageDisplayingEventArgs> ErrorMessageDisplaying;

		/// <summary>
		/// Raised before the message text is pushed to the view.
		/// </summary>
		protected virtual void OnErrorMessageDisplaying(ErrorMessageDisplayingEventArgs args)
		{
			if (ErrorMessageDisplaying != null)
			{
				this.ErrorMessageDisplaying(this, args);
			}
		}

		#endregion

		#region DataChanged
		/// <summary>
		/// Identifies the DataChanged event.
		/// </summary>
		[WFWidgetCategory("Data")]
		public event EventHandler<DataChangedEventArgs> DataChanged;
		#endregion

		#endregion

		/// <summary>
		/// The base export writes only the viewport. Overrides add barcode-specific visual data.
		/// </summary>
		internal virtual void ExportVisualDataInternal(BarcodeVisualData barcodeVisualData)
		{
			barcodeVisualData.Viewport = Infragistics.Portable.VisualData.RectData.FromRect(this.Viewport);
		}

		/// <summary>
		/// Supplies the sample data shown in design mode when Data is empty or still fake.
		/// </summary>
		abstract protected string GetDesignTimeFakeData();

		/// <summary>
		/// The resource warning prefix is joined to the exception message. Handlers receive that
		/// combined text before it is displayed.
		/// </summary>
		internal void ErrorMessage(Exception e_)
		{
			string warningString = this.SRP.GetString("WarningString");
			string errorMessage = warningString + e_.Message;

			ErrorMessageDisplayingEventArgs args = new ErrorMessageDisplayingEventArgs(errorMessage);
			this.OnErrorMessageDisplaying(args);

			this.ErrorMessage(errorMessage);
		}

		/// <summary>
		/// Centres controlSize inside finalSize, shifts half a pixel and rounds. For example,
		/// 100x50 and 81x30 give X = 9.5 - 0.5 = 9, and Y = 10 - 0.5 = 9.5, which Math.Round makes
		/// 10 because it rounds to even.
		/// </summary>
		internal Point CalculateOffset(Size finalSize, Size controlSize)
		{
			Point offset = new Point(0, 0);
			offset.X = (finalSize.Width - controlSize.Width) / 2;
			offset.Y = (finalSize.Height - controlSize.Height) / 2;

			offset.X = System.Math.Round(offset.X - 0.5);
			offset.Y = System.Math.Round(offset.Y - 0.5);

			return offset;
		}

		/// <summary>
		/// Derived barcodes can override this to return a specialised view. It is called once, from
		/// the constructor.
		/// </summary>
		internal virtual XamBarcodeView CreateView()
		{
			return new XamBarcodeView(this);
		}

		/// <summary>
		/// Stores the view; overrides that do extra setup should keep this assignment, because
		/// every property callback dereferences View.
		/// </summary>
		internal virtual void OnViewCreated(XamBarcodeView view)
		{
			this.View = view;
		}

		/// <summary>
		/// Passes the host container to the view, which owns rendering into it.
		/// </summary>
		[JAVASuppressWidgetMember]
		public void ProvideContainer(object container)
		{
			this.View.OnContainerProvided(container);
		}

		/// <summary>
		/// Lets the view react to a change in the host container's size.
		/// </summary>
		[JAVASuppressWidgetMember]
		public void ContainerResized()
		{
			this.View.OnContainerResized();
		}

		/// <summary>
		/// Delegates to the view's Flush.
		/// </summary>
		public void Flush()
		{
			this.View.Flush();
		}

		/// <summary>
		/// Parses the Font string each time it is called; nothing is cached.
		/// </summary>
		internal FontInfo GetFontInfo()
		{
			return Infragistics.Portable.FontUtil.ToFontInfo(this.Font);
		}

		/// <summary>
		/// Read by ArrangeBarcode to decide whether design-time fake data may replace Data.
		/// </summary>
		internal bool IsDesignMode { get; set; }

		/// <summary>
		/// Read and written through Viewport; set to Rect.Empty in the constructor.
		/// </summary>
		private Rect _viewport;
	}
}
