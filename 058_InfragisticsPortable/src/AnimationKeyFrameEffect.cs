/*
 * Holds an ordered list of keyframes for one target object and turns the owning animation's
 * current time into property values written onto that target. Timing settings are copied into
 * fields once, at construction. From then on, each Tick walks a chain of derived values: phase,
 * active time, overall progress, fractional iteration progress, direction and eased progress.
 * Then, for every distinct property id, it picks the two surrounding keyframes and interpolates
 * between them. The frame array, the distinct property ids and their accessors are cached and
 * rebuilt together, and resolved offsets are cached separately; Add clears these caches. Without
 * an associated animation there is no local time, so Tick writes nothing.
 */
using Infragistics.Portable.Controls;
using Infragistics.Portable.Graphics.Media;
using System;
using System.Collections.Generic;
using System.Linq;

namespace Infragistics.Portable
{
    /// <summary>
    /// Defines a set of animation keyframes being applied to a target object. Analogous to browser KeyFrameEffect class in the Web Animations spec
    /// </summary>
    public class AnimationKeyFrameEffect
    {
        /// <summary>
        /// Snapshot of _frames. Null means the next read of Frames, EffectProperties or
        /// EffectPropertyAccessors rebuilds all three caches together.
        /// </summary>
        private AnimationKeyFrame[] _framesCache;

        // timing engine values
        private double _startDelay;
        /// <summary>
        /// Active duration is the iteration duration times the iteration count, e.g. 200 × 3 = 600.
        /// </summary>
        private double _endDelay;
        private double ActiveDuration { get { return _iterationDuration * _iterationCount; } }
        /// <summary>
        /// Start delay plus active duration plus end delay, floored at 0. For example, delay 100,
        /// active 600 and end delay -800 give max(-100, 0) = 0.
        /// </summary>
        internal double EndTime { get { return Math.Max(_startDelay + ActiveDuration + _endDelay, 0); } }
        /// <summary>
        /// Resolved once from _easing; maps directed progress to the eased progress that
        /// GetEffectValue interpolates with.
        /// </summary>
        private Func<double, double> _easingFunction;
        private KeyFrameAnimationFill _fillMode;
        private double _iterationCount;
        private double _iterationDuration;
        private KeyFrameEffectTimingDirection _playbackDirection;
        private double _iterationStart;
        private KeyFrameEffectEasing _easing;

        /// <summary>
        /// Supplies the current time and playback rate. While it is null, HasLocalTime is false,
        /// the phase is Idle and Tick returns without writing.
        /// </summary>
        internal KeyFrameAnimationDirect AssociatedAnimation { get; set; }

        /// <summary>
        /// All timing getters below read these fields rather than Timing itself, so they see the
        /// values present when this method last ran.
        /// </summary>
        private void UpdateTimingCalculations()
        {
            // Clone our timing settings into our fields
            _startDelay = Timing.Delay;
            _endDelay = Timing.EndDelay;
            _fillMode = Timing.Fill;
            _iterationCount = Timing.Iterations;
            _iterationDuration = Timing.Duration;
            _playbackDirection = Timing.Direction;
            _iterationStart = Timing.IterationStart;

            _easing = Timing.Easing;

            // Must run after _easing is assigned, because it resolves from that field.
            _easingFunction = this.ResolveEasingFunction(_easing);
        }

        /// <summary>
        /// Linear and any unlisted enum value both resolve to the identity function, so progress
        /// passes through unchanged.
        /// </summary>
        private Func<double, double> ResolveEasingFunction(KeyFrameEffectEasing easing)
        {
            switch(easing)
            {
                case KeyFrameEffectEasing.Linear:
                    return (p) => { return p; };

                case KeyFrameEffectEasing.ExponentialInOut: 
                    return EasingFunctions.ExponentialEase;

                case KeyFrameEffectEasing.CircleInOut:
                    return EasingFunctions.CircleEase;

                case KeyFrameEffectEasing.CubicInOut:
                    return EasingFunctions.CubicEase;

                default:
                    return (p) => { return p; };
            }
        }

        /// <summary>
        /// Master list of frames in insertion order. It is not sorted, and offset resolution and
        /// interpolation both walk it in this order.
        /// </summary>
        private List<AnimationKeyFrame> _frames = new List<AnimationKeyFrame>();

        /// <summary>
        /// Initializes a new instance of the <see cref="AnimationKeyFrameEffect"/> class.
        /// </summary>
        /// <param name="target">The target of the animation effect. Must be one of object types supported by <see cref="KeyFrameAnimationFactory"/>.</param>
        /// <param name="targetType">The semantic type of the target object.</param>
        /// <param name="dependentRenderer">Dependent renderer for the animation effect.</param>
        /// <param name="timing">The timing parameters for the animation effect.</param>
        public AnimationKeyFrameEffect( object target, AnimationKeyFrameEffectTargetType targetType, IDependentRenderer dependentRenderer, AnimationKeyFrameEffectTiming timing )
        {
            this.Target = target;
            this.TargetType = targetType;
            // Timing has to be set before UpdateTimingCalculations, which reads every setting from
            // it.
            this.Timing = timing;
            UpdateTimingCalculations();
            this.DependentRenderer = dependentRenderer;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="AnimationKeyFrameEffect"/> class.
        /// </summary>
        /// <param name="target">The target of the animation effect. Must be one of object types supported by <see cref="KeyFrameAnimationFactory"/>.</param>
        /// <param name="targetType">The semantic type of the target object.</param>
        /// <param name="dependentRenderer">Dependent renderer for the animation effect.</param>
        /// <param name="timing">The timing parameters for the animation effect.</param>
        /// <param name="frames">The set of frames for the animation.</param>
        public AnimationKeyFrameEffect( object target, AnimationKeyFrameEffectTargetType targetType, IDependentRenderer dependentRenderer, AnimationKeyFrameEffectTiming timing, AnimationKeyFrame[] frames )
        {
            this.Target = target;
            this.TargetType = targetType;
            this.DependentRenderer = dependentRenderer;
            // Timing is assigned before the timing fields are copied from it. The frames go
            // straight into the list, which is fine because no cache has been built yet.
            this.Timing = timing;
            UpdateTimingCalculations();
            this._frames.AddRange( frames );
        }

        /// <summary>
        /// Gets the target object of the animation.
        /// </summary>
        public object Target { get; private set; }

        /// <summary>
        /// Gets the semantic target type for the animation.
        /// </summary>
        public AnimationKeyFrameEffectTargetType TargetType { get; private set; }

        /// <summary>
        /// Gets the dependent renderer for the animation.
        /// </summary>
        public IDependentRenderer DependentRenderer { get; private set; }

        /// <summary>
        /// Computed on first read and cleared by Add. Index i is the resolved offset of Frames[i].
        /// </summary>
        protected double[] ResolvedOffsets { get
            {
                if ( _resolvedOffsets == null )
                {
                    _resolvedOffsets = this.ComputeResolvedOffsets();
                }

                return _resolvedOffsets;
            }
        }

        private double[] _resolvedOffsets;

        /// <summary>
        /// Frames with an explicit offset keep it, and runs of frames without one (NaN) are spread
        /// evenly between the previous offset and 1. For example, four frames with offsets NaN,
        /// 0.2, NaN, NaN resolve to 0, 0.2, 0.6, 1.0. Explicit offsets are taken as given, with no
        /// clamping or ordering check.
        /// </summary>
        private double[] ComputeResolvedOffsets()
        {
            var frames = this.Frames;

            // With zero or one frame, a single offset is returned: the frame's own offset, 1 for a
            // lone frame without one, or 0 with no frames. This keeps index 0 valid, and avoids a
            // division by zero in the spacing step.
            if ( frames.Length <= 1 )
            {
                if ( frames.Length == 1 )
                {
                    return new double[] { double.IsNaN( frames[ 0 ].Offset ) ? 1.0 : frames[ 0 ].Offset };
                }

                return new double[1];
            }

            AnimationKeyFrame[] filteredKeyframes = frames;

            double[] computedOffsets = new double[ filteredKeyframes.Length ];
            // The step starts by spreading all frames evenly over [0, 1]: 1/3 for four frames.
            // Each explicit offset rebases it to the remaining gap divided by the frames still to
            // come, e.g. (1 - 0.2) / 2 = 0.4 after the 0.2 frame in the example above.
            double procedureOffset = 1.0 / ( filteredKeyframes.Length - 1 );

            double previousOffset = 0.0;

            for ( int i = 0; i < filteredKeyframes.Length; i++ )
            {
                if ( double.IsNaN( filteredKeyframes[ i ].Offset ) )
                {
                    computedOffsets[ i ] = previousOffset;
                }
                else
                {
                    computedOffsets[ i ] = filteredKeyframes[ i ].Offset;
                    previousOffset = filteredKeyframes[ i ].Offset;
                    // There is no recomputation at the last frame, where the divisor would be
                    // zero.
                    if ( ( filteredKeyframes.Length - 1 - i ) > 0 )
                    {
                        procedureOffset = ( 1.0 - previousOffset ) / ( filteredKeyframes.Length - 1 - i );
                    }
                }

                // The running offset advances after every frame, so the next NaN frame takes the
                // value one step past the previous one.
                previousOffset += procedureOffset;
            }

            return computedOffsets;
        }

        /// <summary>
        /// Adds a frame to the keyframe effect.
        /// </summary>
        /// <param name="frame">The frame to add.</param>
        public AnimationKeyFrameEffect Add(AnimationKeyFrame frame)
        {
            // Clearing the caches makes the next reads rebuild the frame array, the distinct
            // property list, the accessors and the resolved offsets. The accessor array is not
            // cleared here because it is rebuilt whenever the frame cache is.
            this._frames.Add(frame);
            this._framesCache = null;
            this._effectPropertiesCache = null;
            this._resolvedOffsets = null;
            return this;
        }

        /// <summary>
        /// The new frame keeps a NaN offset, so ComputeResolvedOffsets places it by even spacing. A
        /// null props array yields an empty frame.
        /// </summary>
        public AnimationKeyFrameEffect AddFrame(params AnimationKeyFrameProperty[] props)
        {
            var frame = new AnimationKeyFrame();
            if (props != null)
            {
                for ( int i = 0; i < props.Length; i++ )
                {
                    frame.Add( props[ i ] );
                }
            }

            this.Add(frame);

            return this;
        }

        /// <summary>
        /// Same as AddFrame, except the frame carries the explicit offset, which anchors the even
        /// spacing of its neighbours.
        /// </summary>
        public AnimationKeyFrameEffect AddFrameWithOffset(double offset, params AnimationKeyFrameProperty[] props)
        {
            var frame = new AnimationKeyFrame(offset);
            if (props != null)
            {
                for ( int i = 0; i < props.Length; i++ )
                {
                    frame.Add( props[ i ] );
                }
            }

            this.Add(frame);

            return this;
        }

        private double LocalTime { get
            {
                if (this.AssociatedAnimation != null)
                {
                    return AssociatedAnimation.CurrentTime;
                }
                else
                {
                    return double.NaN;
                }
            }
        }

        private bool HasLocalTime { get
            {
                if (this.AssociatedAnimation != null)
                {
                    return AssociatedAnimation.HasCurrentTime;
                }
                else
                {
                    return false;
                }
            }
        }

        /// <summary>
        /// The start delay clamped into [0, EndTime], e.g. delay 100 with EndTime 700 gives 100.
        /// </summary>
        private double BeforeActiveBoundaryTime
        {
            get
            {
                return Math.Max(Math.Min(this._startDelay, this.EndTime), 0);
            }
        }

        /// <summary>
        /// The end of the active interval, clamped the same way: delay 100 plus active 600 gives
        /// 700.
        /// </summary>
        private double ActiveAfterBoundaryTime
        {
            get
            {
                return Math.Max(Math.Min(this._startDelay + this.ActiveDuration, this.EndTime), 0);
            }
        }

        /// <summary>
        /// Only a negative playback rate counts as backwards. A missing animation or a rate of zero
        /// counts as forwards.
        /// </summary>
        private bool AnimationIsForwards
        {
            get
            {
                if (this.AssociatedAnimation != null && this.AssociatedAnimation.PlaybackRate < 0)
                {
                    return false;
                }

                return true;
            }
        }

        /// <summary>
        /// Exact boundary times are assigned by playback direction. With delay 100 and active
        /// duration 600: time 50 is Before; time 100 is Active going forwards but Before going
        /// backwards; time 700 is After going forwards but Active going backwards. Idle means there
        /// is no local time at all.
        /// </summary>
        private KeyFrameAnimationEffectPhase CurrentPhase
        {
            get
            {
                if (this.HasLocalTime &&
                ( this.LocalTime < this.BeforeActiveBoundaryTime ||
                  ( !this.AnimationIsForwards &&
                  this.LocalTime == this.BeforeActiveBoundaryTime ) ) )
                {
                    return KeyFrameAnimationEffectPhase.Before;
                }

                if (this.HasLocalTime &&
                ( this.LocalTime > this.ActiveAfterBoundaryTime ||
                  ( this.AnimationIsForwards &&
                  this.LocalTime == this.ActiveAfterBoundaryTime ) ) )
                {
                    return KeyFrameAnimationEffectPhase.After;
                }

                if (this.HasLocalTime)
                {
                    return KeyFrameAnimationEffectPhase.Active;
                }

                return KeyFrameAnimationEffectPhase.Idle;
            }
        }

        /// <summary>
        /// Time measured from the end of the start delay. In the Before phase it is clamped to 0,
        /// and in the After phase to [0, ActiveDuration], but only when the fill mode extends that
        /// way. Otherwise it is NaN. For example, local time 900 with delay 100, active 600 and
        /// forwards fill gives 600.
        /// </summary>
        private double ActiveTime
        {
            get
            {
                if (this.CurrentPhase == KeyFrameAnimationEffectPhase.Before &&
                ( this._fillMode == KeyFrameAnimationFill.Backwards ||
                 this._fillMode == KeyFrameAnimationFill.Both ) )
                {
                    return Math.Max(this.LocalTime - this._startDelay, 0);
                }
                else if (this.CurrentPhase == KeyFrameAnimationEffectPhase.Active)
                {
                    return this.LocalTime - this._startDelay;
                }
                else if (this.CurrentPhase == KeyFrameAnimationEffectPhase.After && 
                    ( this._fillMode == KeyFrameAnimationFill.Forwards ||
                    this._fillMode == KeyFrameAnimationFill.Both ) )
                {
                    return Math.Max(Math.Min(this.LocalTime - this._startDelay, this.ActiveDuration), 0);
                }
                else
                {
                    return double.NaN;
                }
            }
        }

        /// <summary>
        /// True in exactly the cases where ActiveTime returns a number rather than NaN. The Has*
        /// properties below chain down to this check, and Tick checks it before doing any work.
        /// </summary>
        private bool HasActiveTime
        {
            get
            {
                if (!this.HasLocalTime)
                {
                    return false;
                }
                else if (this.CurrentPhase == KeyFrameAnimationEffectPhase.Before &&
                ( this._fillMode == KeyFrameAnimationFill.Backwards ||
                 this._fillMode == KeyFrameAnimationFill.Both ) )
                {
                    return true;
                }
                else if (this.CurrentPhase == KeyFrameAnimationEffectPhase.Active)
                {
                    return true;
                }
                else if (this.CurrentPhase == KeyFrameAnimationEffectPhase.After && 
                    ( this._fillMode == KeyFrameAnimationFill.Forwards ||
                     this._fillMode == KeyFrameAnimationFill.Both ) )
                {
                    return true;
                }
                else
                {
                    return false;
                }
            }
        }

        private bool HasOverallProgress
        {
            get
            {
                if (!this.HasActiveTime)
                {
                    return false;
                }

                return true;
            }
        }

        /// <summary>
        /// Gets the overall progress point considering iteration count, iteration start, etc.
        /// </summary>
        private double OverallProgress
        {
            get
            {
                if (!this.HasActiveTime)
                {
                    return double.NaN;
                }

                // Overall progress is measured in iterations and shifted by the iteration start.
                // For example, active time 450, duration 200 and iteration start 0.5 give 2.25 +
                // 0.5 = 2.75.
                double progress = 0;

                // A zero duration would divide by zero. Instead, progress jumps straight from 0
                // (Before) to the full iteration count.
                if (this._iterationDuration == 0)
                {
                    if (this.CurrentPhase == KeyFrameAnimationEffectPhase.Before)
                    {
                        progress = 0.0;
                    }
                    else
                    {
                        progress = this._iterationCount;
                    }
                }

                else
                {
                    progress = this.ActiveTime / this._iterationDuration;
                }
                
                return progress + this._iterationStart;
            }
        }

        private bool HasSimpleIterationProgress
        {
            get
            {
                if (!this.HasOverallProgress)
                {
                    return false;
                }

                return true;
            }
        }

        /// <summary>
        /// The fractional position inside the current iteration.
        /// </summary>
        private double SimpleIterationProgress
        {
            get
            {
                if (!this.HasOverallProgress)
                {
                    return double.NaN;
                }

                double progress = 1;

                // Infinite overall progress has no usable remainder, so the fraction comes from
                // the iteration start instead.
                if (double.IsInfinity(this.OverallProgress))
                {
                    progress = this._iterationStart % 1.0;
                }
                else
                {
                    progress = this.OverallProgress % 1.0;
                }

                // Exactly at the end of the active interval, a fraction of 0 becomes 1 so that the
                // final state is shown rather than a wrap back to the start. For example, 3
                // iterations of 200 at active time 600 give an overall progress of 3, a remainder
                // of 0, and then 1.0.
                if (progress == 0.0)
                {
                    if (this.CurrentPhase == KeyFrameAnimationEffectPhase.Active || this.CurrentPhase == KeyFrameAnimationEffectPhase.After)
                    {
                        if (this.ActiveTime == this.ActiveDuration && this._iterationCount != 0)
                        {
                            progress = 1.0;
                        }
                    }
                }

                return progress;
            }
        }

        private bool HasCurrentIteration
        {
            get
            {
                if (!this.HasActiveTime)
                {
                    return false;
                }

                return true;
            }
        }

        /// <summary>
        /// The zero-based index of the current iteration.
        /// </summary>
        private double CurrentIteration
        {
            get
            {
                if (!this.HasActiveTime)
                {
                    return double.NaN;
                }

                if ((this.CurrentPhase == KeyFrameAnimationEffectPhase.After &&
                      double.IsInfinity(this._iterationCount)))
                {
                    return double.PositiveInfinity;
                }

                // This matches the bump to 1 in SimpleIterationProgress: an overall progress of 3
                // reported as fraction 1 counts as iteration 2, the last one, rather than 3.
                if (this.SimpleIterationProgress == 1)
                {
                    return Math.Floor(this.OverallProgress) - 1;
                }
                else
                {
                    return Math.Floor(this.OverallProgress);
                }

            }
        }

        private bool HasDirectedProgress
        {
            get
            {
                return this.HasSimpleIterationProgress;
            }
        }

        /// <summary>
        /// In backwards iterations the fraction is mirrored, so 0.3 becomes 0.7.
        /// </summary>
        private double DirectedProgress
        {
            get
            {
                if (!this.HasSimpleIterationProgress)
                {
                    return double.NaN;
                }

                if (GetCurrentDirection())
                {
                    return this.SimpleIterationProgress;
                }
                else
                {
                    return 1 - this.SimpleIterationProgress;
                }
            }
        }

        /// <summary>
        /// Alternate plays even iterations forwards and odd ones backwards. AlternateReverse adds
        /// one to the iteration first, so iteration 0 plays backwards and iteration 1 forwards. An
        /// infinite iteration counts as forwards.
        /// </summary>
        private bool GetCurrentDirection()
        {
            bool directedFlag = true;

            if (this._playbackDirection == KeyFrameEffectTimingDirection.Normal)
            {
                directedFlag = true;
            }
            else if (this._playbackDirection == KeyFrameEffectTimingDirection.Reverse)
            {
                directedFlag = false;
            }
            else
            {
                // current direction depends on the iteration
                var iteration = CurrentIteration;

                if (this._playbackDirection == KeyFrameEffectTimingDirection.AlternateReverse)
                {
                    iteration++;
                }

                if (double.IsInfinity(iteration))
                {
                    directedFlag = true;
                }
                else if (iteration % 2 == 0)
                {
                    directedFlag = true;
                }
                else
                {
                    directedFlag = false;
                }
            }

            return directedFlag;
        }

        private bool HasTransformedProgress
        {
            get
            {
                return this.HasDirectedProgress;
            }
        }

        /// <summary>
        /// The directed progress after easing. GetEffectValue reads this value through
        /// IterationProgress.
        /// </summary>
        private double TransformedProgress
        {
            get
            {
                if (!this.HasDirectedProgress)
                {
                    return double.NaN;
                }

                bool beforeFlag = false;
                bool directed = GetCurrentDirection();

                if (directed && this.CurrentPhase == KeyFrameAnimationEffectPhase.Before)
                {
                    beforeFlag = true;
                }

                if (!directed && this.CurrentPhase == KeyFrameAnimationEffectPhase.After)
                {
                    beforeFlag = true;
                }

                return this.TimingFunction(this.DirectedProgress, beforeFlag);
            }
        }

        private double IterationProgress
        {
            get
            {
                return this.TransformedProgress;
            }
        }

        private bool HasIterationProgress
        {
            get
            {
                return this.HasTransformedProgress;
            }
        }

        private double TimingFunction(double directedProgress, bool beforeFlag)
        {
            return this._easingFunction(directedProgress);
        }

        /// <summary>
        /// EffectProperties and EffectPropertyAccessors are built together in the same order, so
        /// index i pairs a property id with its accessor.
        /// </summary>
        internal void Tick()
        {
            if (!HasTransformedProgress)
            {
                return;
            }

            var _t = this.TransformedProgress;

            for ( int i = 0; i < EffectProperties.Length; i++ )
            {
                var effectValue = this.GetEffectValue( EffectProperties[ i ], EffectPropertyAccessors[ i ] );
                this.ApplyEffectValue( EffectProperties[ i ], EffectPropertyAccessors[ i ], effectValue );
            }
        }

        /// <summary>
        /// Whatever GetEffectValue returned is passed on, null included.
        /// </summary>
        private void ApplyEffectValue( AnimationKeyFramePropertyId animationKeyFramePropertyId, KeyFramePropertyAccessor accessor, object value )
        {
            accessor.SetValue( this.Target, value );
        }

        /// <summary>
        /// Each call collects the frames that define the property, pads the ends with the target's
        /// current value, picks the base frame and its successor around progress p, and
        /// interpolates between them.
        /// </summary>
        private object GetEffectValue( AnimationKeyFramePropertyId animationKeyFramePropertyId, KeyFramePropertyAccessor accessor )
        {
            if ( !HasIterationProgress )
            {
                return null;
            }

            AnimationKeyFramePropertyId targetProperty = animationKeyFramePropertyId;

            double p = this.IterationProgress;

            if ( this.Target == null )
            {
                return null;
            }

            // This value is read on every call. It is returned when no frame defines the property,
            // and it fills missing frames at offsets 0 and 1.
            object underlyingValue = this.GetUnderlyingValue( targetProperty, accessor );

            // filter keyframes containing this property
            var filteredKeyFrames = new List<AnimationKeyFrame>();
            var filteredResolvedOffsets = new List<double>();

            // A frame that lists the same property twice is added twice here, each time with its
            // offset.
            for ( int i = 0; i < Frames.Length; i++ )
            {
                for ( int pi = 0; pi < Frames[ i ].Properties.Length; pi++ )
                {
                    if ( Frames[ i ].Properties[ pi ].PropertyId == targetProperty )
                    {
                        filteredKeyFrames.Add( Frames[ i ] );
                        filteredResolvedOffsets.Add( this.ResolvedOffsets[ i ] );
                    }
                }
            }

            // Tick then writes the target's current value back unchanged.
            if ( filteredKeyFrames.Count == 0 )
            {
                return underlyingValue;
            }

            // For example, with a single frame at 0.5 setting opacity 1 and a current opacity of
            // 0.2, the list becomes 0:0.2, 0.5:1, 1:0.2. After this step, index 0 always has
            // offset 0.
            if ( filteredResolvedOffsets[ 0 ] != 0.0 )
            {
                filteredKeyFrames.Insert( 0, new AnimationKeyFrame( 0.0 ).Add( new AnimationKeyFrameProperty( targetProperty, underlyingValue ) ) );
                filteredResolvedOffsets.Insert( 0, 0.0 );
            }

            if ( filteredResolvedOffsets[ filteredKeyFrames.Count - 1 ] != 1.0 )
            {
                filteredKeyFrames.Add( new AnimationKeyFrame( 1.0 ).Add( new AnimationKeyFrameProperty( targetProperty, underlyingValue ) ) );
                filteredResolvedOffsets.Add( 1.0 );
            }

            bool specifiedExtremeKeyframes = false;
            var extremeFrames = new List<AnimationKeyFrame>();
            var extremeOffsets = new List<double>();

            // When p is below 0, the frames sitting at offset exactly 0 are counted. If there is
            // more than one, the first of them alone supplies the value.
            if ( p < 0 )
            {
                var start = 0;
                for ( int i = 0; i < filteredKeyFrames.Count; i++ )
                {
                    if ( filteredResolvedOffsets[ i ] != 0 )
                    {
                        break;
                    }

                    start++;
                }

                if ( start > 1 )
                {
                    specifiedExtremeKeyframes = true;
                    extremeFrames.Add( filteredKeyFrames[ 0 ] );

                    extremeOffsets.Add( filteredResolvedOffsets[ 0 ] );
                }
            }

            // When p is 1 or more, the frames sitting at offset exactly 1 are counted from the
            // end. For example, offsets 0, 1, 1 with p = 1 give a count of 2, so the last frame's
            // value is used directly.
            if ( p >= 1 )
            {
                var start = 0;
                for ( int i = filteredKeyFrames.Count - 1; i >= 0; i-- )
                {
                    if ( filteredResolvedOffsets[ i ] != 1 )
                    {
                        break;
                    }

                    start++;
                }

                if ( start > 1 )
                {
                    specifiedExtremeKeyframes = true;
                    extremeFrames.Add( filteredKeyFrames[ filteredKeyFrames.Count - 1 ] );

                    extremeOffsets.Add( filteredResolvedOffsets[ filteredResolvedOffsets.Count - 1 ] );
                }
            }

            // The base is the last frame, before the first offset above p, whose offset is at most
            // p. For example, offsets 0, 0.5, 1 with p = 0.75 pick the frame at 0.5, with the
            // frame at 1 as its successor.
            if ( specifiedExtremeKeyframes == false )
            {
                AnimationKeyFrame baseFrame = null;
                int baseOffset = -1;

                for ( int i = 0; i < filteredKeyFrames.Count; i++ )
                {
                    if ( !( filteredResolvedOffsets[ i ] <= p ) )
                    {
                        break;
                    }

                    baseFrame = filteredKeyFrames[ i ];
                    baseOffset = i;
                }

                // No offset is at or below p, for example when p is negative. Since index 0 has
                // offset 0 after padding, this fallback always finds a frame: the last one of the
                // leading run at offset 0.
                if ( baseOffset == -1 )
                {
                    for ( int i = 0; i < filteredKeyFrames.Count; i++ )
                    {
                        if ( filteredResolvedOffsets[ i ] != 0 )
                        {
                            break;
                        }

                        baseFrame = filteredKeyFrames[ i ];
                        baseOffset = i;
                    }
                }

                extremeFrames.Add( baseFrame );
                extremeOffsets.Add( filteredResolvedOffsets[ baseOffset ] );

                if ( baseOffset < ( filteredKeyFrames.Count - 1 ) )
                {
                    extremeFrames.Add( filteredKeyFrames[ baseOffset + 1 ] );
                    extremeOffsets.Add( filteredResolvedOffsets[ baseOffset + 1 ] );
                }
            }

            // A single frame means either an extreme case or a base that is the last frame, as
            // when p reaches the final offset. Its value is returned without interpolation.
            if ( extremeFrames.Count == 1 )
            {
                for ( int i = 0; i < extremeFrames[ 0 ].Properties.Length; i++ )
                {
                    if ( extremeFrames[ 0 ].Properties[ i ].PropertyId == targetProperty )
                    {
                        return extremeFrames[ 0 ].Properties[ i ].Value;
                    }
                }

                return null;
            }
            else
            {
                // Progress rescaled into the local interval. With p1 = 0.5, p2 = 1 and p = 0.75, v
                // = 0.5. A p below the base offset, as in the negative-p fallback, gives v below
                // 0, and the result extrapolates.
                var p1 = extremeOffsets[ 0 ];
                var p2 = extremeOffsets[ extremeFrames.Count - 1 ];

                // If a frame defines the property more than once, GetProperty's map holds that
                // frame's last definition.
                var s = extremeFrames[ 0 ].GetProperty( targetProperty ).Value;
                var e = extremeFrames[ 1 ].GetProperty( targetProperty ).Value;

                var v = ( p - p1 ) / ( p2 - p1 );

                return this.InterpolateValue( targetProperty, v, s, e );
            }

        }

        /// <summary>
        /// The value type is chosen by property id: brushes, Thickness, double, CornerRadius,
        /// MatrixTransform or double[]. A value of another type makes the cast throw
        /// InvalidCastException, and property ids not listed here yield null.
        /// </summary>
        private object InterpolateValue(AnimationKeyFramePropertyId targetProperty, double p, object startValue, object endValue)
        {
            switch (targetProperty)
            {
                case AnimationKeyFramePropertyId.BackgroundColor:
                case AnimationKeyFramePropertyId.BorderColor:
                case AnimationKeyFramePropertyId.Color:
                case AnimationKeyFramePropertyId.Stroke:
                    return BrushUtil.GetInterpolation((Brush)startValue, p, (Brush)endValue, InterpolationMode.RGB);

                case AnimationKeyFramePropertyId.BorderWidth:
                case AnimationKeyFramePropertyId.Margin:
                    return InterpolationUtil.InterpolateThickness(p, (Thickness)startValue, (Thickness)endValue);

                case AnimationKeyFramePropertyId.FontSize:
                case AnimationKeyFramePropertyId.Width:
                case AnimationKeyFramePropertyId.Height:
                case AnimationKeyFramePropertyId.Left:
                case AnimationKeyFramePropertyId.Top:
                case AnimationKeyFramePropertyId.StrokeWidth:
                case AnimationKeyFramePropertyId.StrokeDashOffset:
                    // Plain linear interpolation: start 10, end 20 and p = 0.25 give 12.5.
                    return (double)startValue + p * ((double)endValue - (double)startValue);

                case AnimationKeyFramePropertyId.Opacity:
                    return (double)startValue + p * ((double)endValue - (double)startValue);

                case AnimationKeyFramePropertyId.BorderRadius:
                    return InterpolationUtil.InterpolateCornerRadius(p, (CornerRadius)startValue, (CornerRadius)endValue);

                case AnimationKeyFramePropertyId.Transform:
                    return InterpolateMatrixTransforms(p, (MatrixTransform)startValue, (MatrixTransform)endValue);

                case AnimationKeyFramePropertyId.StrokeDashArray:
                    return InterpolationUtil.InterpolateDashArrays(p, (double[])startValue, (double[])endValue);

                default:
                    return null;
            }
        }

        /// <summary>
        /// Both matrices are split into rotation, scale and translation. Each part is interpolated,
        /// and the result is recomposed into a new transform; neither input is modified.
        /// </summary>
        private MatrixTransform InterpolateMatrixTransforms(double p, MatrixTransform startValue, MatrixTransform endValue)
        {
            // always interpolate matrix transforms in affine representation so we do proper directed rotations and such
            var interp = TransformMatrixHelpler.AffineInterpolate(p, startValue.Matrix, endValue.Matrix);
            return new MatrixTransform { Matrix = interp };
        }

        private object GetUnderlyingValue(AnimationKeyFramePropertyId targetProperty, KeyFramePropertyAccessor accessor)
        {
            return accessor.GetValue( this.Target);
        }

        /// <summary>
        /// Frames, EffectProperties and EffectPropertyAccessors share one rebuild block. The frame
        /// array is stored first, so the Frames reads inside GetEffectProperties find it non-null
        /// and do not recurse. Property ids come before accessors because
        /// GetEffectPropertyAccessors reads EffectProperties.
        /// </summary>
        public AnimationKeyFrame[] Frames { get
            {
                if ( this._framesCache == null)
                {
                    this._framesCache = this._frames.ToArray();

                    this._effectPropertiesCache = this.GetEffectProperties();
                    this._effectPropertyAccessors = this.GetEffectPropertyAccessors();
                }

                return this._framesCache;
            }
        }

        /// <summary>
        /// These two arrays are index-aligned: accessor i reads and writes the property with id i.
        /// </summary>
        private AnimationKeyFramePropertyId[] _effectPropertiesCache;
        private KeyFramePropertyAccessor[] _effectPropertyAccessors;

        public AnimationKeyFramePropertyId[] EffectProperties
        {
            get
            {
                if (this._framesCache == null)
                {
                    this._framesCache = this._frames.ToArray();

                    this._effectPropertiesCache = this.GetEffectProperties();
                    this._effectPropertyAccessors = this.GetEffectPropertyAccessors();
                }

                return this._effectPropertiesCache;
            }
        }

        public KeyFramePropertyAccessor[] EffectPropertyAccessors
        {
            get
            {
                if (this._framesCache == null)
                {
                    this._framesCache = this._frames.ToArray();

                    this._effectPropertiesCache = this.GetEffectProperties();
                    this._effectPropertyAccessors = this.GetEffectPropertyAccessors();
                }

                return this._effectPropertyAccessors;
            }
        }

        /// <summary>
        /// One accessor per distinct property id, in the same order. Each is built with the
        /// AssociatedAnimation value current at the moment the caches are rebuilt.
        /// </summary>
        private KeyFramePropertyAccessor[] GetEffectPropertyAccessors()
        {
            var list = new List<KeyFramePropertyAccessor>();

            for ( int i = 0; i < this.EffectProperties.Length; i++ )
            {
                list.Add( KeyFrameAnimationFactory.Instance.GetPropertyAccessor( this.AssociatedAnimation, this, this.EffectProperties[ i ]) );
            }

            return list.ToArray();
        }

        /// <summary>
        /// Distinct property ids in order of first appearance. For example, frames {Opacity, Width}
        /// and {Width, Top} give Opacity, Width, Top.
        /// </summary>
        private AnimationKeyFramePropertyId[] GetEffectProperties()
        {
            var list = new List<AnimationKeyFramePropertyId>();
            var hash = new HashSet<AnimationKeyFramePropertyId>();

            for ( int i = 0; i < this.Frames.Length; i++ )
            {
                for ( int j = 0; j < this.Frames[ i ].Properties.Length; j++ )
                {
                    if ( !hash.Contains( this.Frames[ i ].Properties[ j ].PropertyId ) )
                    {
                        hash.Add( this.Frames[ i ].Properties[ j ].PropertyId );
                        list.Add( this.Frames[ i ].Properties[ j ].PropertyId );
                    }
                }
            }

            return list.ToArray();
        }

        /// <summary>
        /// Forcing fill to Both gives a time before or after the active interval a value too, so a
        /// single Tick writes the effect's current values onto the target. The original fill mode
        /// is then put back.
        /// </summary>
        internal void CommitStyles()
        {
            var fillCache = this._fillMode;

            this._fillMode = KeyFrameAnimationFill.Both;

            this.Tick();

            this._fillMode = fillCache;
        }

        /// <summary>
        /// Timing for the animation.
        /// </summary>
        public AnimationKeyFrameEffectTiming Timing { get; private set; } 
    }
}
