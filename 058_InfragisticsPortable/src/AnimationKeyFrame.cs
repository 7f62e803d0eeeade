using System.Collections.Generic;
using System.Linq;

namespace Infragistics.Portable
{
    /// <summary>
    /// Defines an animation keyframe.
    /// </summary>
    public class AnimationKeyFrame
    {
        public AnimationKeyFrame()
        {
            // NaN means "no explicit offset". The effect spaces such frames evenly.
            this.Offset = double.NaN;
        }

        public AnimationKeyFrame(double offset)
        {
            this.Offset = offset;
        }

        /// <summary>
        /// Gets or sets the offset for the keyframe.
        /// </summary>
        public double Offset { get; set; }

        private List<AnimationKeyFrameProperty> _properties = new List<AnimationKeyFrameProperty>();
        private AnimationKeyFrameProperty[] _propertiesCache;

        /// <summary>
        /// Gets the properties defined in this keyframe, as an array.
        /// </summary>
        public AnimationKeyFrameProperty[] Properties { get
            {
                if (this._propertiesCache == null)
                {
                    this._propertiesCache = this._properties.ToArray();
                }

                return this._propertiesCache;
            }
        }

        private Dictionary<AnimationKeyFramePropertyId, AnimationKeyFrameProperty> _propertiesMap;

        public AnimationKeyFrameProperty GetProperty(AnimationKeyFramePropertyId id)
        {
            if (this._propertiesMap == null)
            {
                this._propertiesMap = new Dictionary<AnimationKeyFramePropertyId, AnimationKeyFrameProperty>();

                for ( int i = 0; i < this.Properties.Length; i++ )
                {
                    // If an id appears twice, the later property wins in this lookup, while
                    // Properties still lists both.
                    this._propertiesMap[this.Properties[i].PropertyId] = this.Properties[i];
                }
            }
            
            if (this._propertiesMap.ContainsKey(id))
            {
                return this._propertiesMap[id];
            }

            return null;
        }

        /// <summary>
        /// Creates a new empty animation keyframe.
        /// </summary>
        /// <returns></returns>
        public static AnimationKeyFrame Create()
        {
            return new AnimationKeyFrame();
        }

        /// <summary>
        /// Creates a new animation keyframe with a given offset.
        /// </summary>
        /// <param name="offset">The offset of the keyframe in the range [0.0, 1.0]</param>
        /// <returns></returns>
        public static AnimationKeyFrame CreateWithOffset(double offset)
        {
            return new AnimationKeyFrame()
            {
                Offset = offset
            };

        }

        /// <summary>
        /// Creates a new animation keyframe with a given set of properties.
        /// </summary>
        /// <param name="offset">The offset of the keyframe in the range [0.0, 1.0]</param>
        /// <param name="properties">THe properties to add to the keyframe.</param>
        /// <returns></returns>
        public static AnimationKeyFrame CreateWithOffsetAndProperties(double offset, AnimationKeyFrameProperty[] properties)
        {
            var frame = new AnimationKeyFrame()
            {
                Offset = offset
            };

            // Adds to the list directly. This is safe only because the caches are still null on a
            // new frame.
            frame._properties.AddRange(properties);

            return frame;
        }

        /// <summary>
        /// Adds a new property to the animation keyframe.
        /// </summary>
        /// <param name="property">The property to add.</param>
        public AnimationKeyFrame Add(AnimationKeyFrameProperty property)
        {
            this._properties.Add(property);
            this._propertiesCache = null;
            // Both derived caches must be cleared, or lookups would miss the new property.
            this._propertiesMap = null;
            return this;
        }
    }
}
