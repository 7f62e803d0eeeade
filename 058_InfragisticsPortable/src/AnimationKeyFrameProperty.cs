using Infragistics.Portable.Graphics.Media;

namespace Infragistics.Portable
{
    /// <summary>
    /// Defines a key frame property for the Animation engine.
    /// </summary>
    public class AnimationKeyFrameProperty
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="AnimationKeyFrameProperty"/> class.
        /// </summary>
        /// <param name="id">The id of the property.</param>
        /// <param name="value">The value of the property.</param>
        public AnimationKeyFrameProperty(AnimationKeyFramePropertyId id, object value)
        {
            this.PropertyId = id;
            this.Value = value;
        }

        /// <summary>
        /// Gets the id of the property.
        /// </summary>
        public AnimationKeyFramePropertyId PropertyId { get; private set; }

        private object _value;

        /// <summary>
        /// Gets or sets the value of the animation keyframe.
        /// </summary>
        public object Value {
            get { return this._value; }
            set
            {
                // Transform values are normalised to a MatrixTransform on every set, so
                // interpolation can cast them directly.
                var _v = this.CheckCoercions(value);
                this._value = _v;
            }
        }

        private object CheckCoercions(object value)
        {
            if (this.PropertyId == AnimationKeyFramePropertyId.Transform)
            {
                var m = this.CoerceToMatrix(value);

                return new MatrixTransform()
                {
                    Matrix = m
                };
            }

            return value;
        }

        private Matrix CoerceToMatrix(object value)
        {
            if (value is MatrixTransform)
            {
                return ((MatrixTransform)value).Matrix;
            }
            else if (value is ScaleTransform)
            {
                var scale = (ScaleTransform)value;
                return TransformMatrixHelpler.GetAffineTransformation(0, scale.ScaleX, scale.ScaleY, new Point(0, 0));
            }
            else if (value is RotateTransform)
            {
                return TransformMatrixHelpler.GetAffineTransformation(((RotateTransform)value).Angle, 1, 1, new Point(0, 0));
            }
            else if (value is TranslateTransform)
            {
                var trans = (TranslateTransform)value;
                return TransformMatrixHelpler.GetAffineTransformation(0, 1, 1, new Point(trans.X, trans.Y));
            }
            else if (value is TransformGroup)
            {
                var group = (TransformGroup)value;

                // Children are combined from first to last, each new child multiplied on the right
                // of the running result.
                var mat = this.CoerceToMatrix(group.Children[0]);

                for ( int i = 1; i < group.Children.Count; i++ )
                {
                    var m2 = this.CoerceToMatrix( group.Children[ i ] );
                    mat = TransformMatrixHelpler.AffineMultiply( mat, m2 );
                }

                return mat;
            }

            // Anything that is not a known transform must be a Matrix, or this cast throws.
            return (Matrix)value;
        }
    }
}
