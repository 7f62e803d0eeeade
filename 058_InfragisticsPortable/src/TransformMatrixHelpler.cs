/*
 * Static helpers for 2D affine matrices made of rows (M11, M12) and (M21, M22) plus offsets. They
 * split a matrix into rotation, per-axis scale and translation, build a matrix back from those
 * parts, multiply matrices, and interpolate two matrices by interpolating their parts.
 */
using Infragistics.Portable.Graphics.Media;
using System;
using System.Runtime.CompilerServices;
using Infragistics.Portable;

namespace Infragistics.Portable
{
    internal class TransformMatrixHelpler
    {
        /// <summary>
        /// The angle of the first row in degrees, from atan2, within (-180, 180]. For example, M11
        /// = 0 and M12 = 1 give 90.
        /// </summary>
        public static double AffineExtractRotation(Matrix m)
        {
            return Math.Atan2( m.M12, m.M11 ) * 180.0 / Math.PI;
        }

        /// <summary>
        /// The scales are the lengths of the rows, so they are never negative.
        /// </summary>
        public static double AffineExtractScaleX(Matrix m)
        {
            return Math.Sqrt( m.M11 * m.M11 + m.M12 * m.M12 );
        }

        public static double AffineExtractScaleY(Matrix m)
        {
            return Math.Sqrt( m.M21 * m.M21 + m.M22 * m.M22 );
        }

        public static Point AffineExtractTranslation(Matrix m)
        {
            return new Point( m.OffsetX, m.OffsetY );
        }

        public static Matrix AffineMultiply(Matrix m1, Matrix m2)
        {
            // m1 is applied first: its translation is transformed by m2, and m2's translation is
            // added.
            return new Matrix()
            {
                M11 = m1.M11 * m2.M11 + m1.M12 * m2.M21,
                M12 = m1.M11 * m2.M12 + m1.M12 * m2.M22,
                OffsetX = m1.OffsetX * m2.M11 + m1.OffsetY * m2.M21 + m2.OffsetX,
                M21 = m1.M21 * m2.M11 + m1.M22 * m2.M21,
                M22 = m1.M21 * m2.M12 + m1.M22 * m2.M22,
                OffsetY = m1.OffsetX * m2.M12 + m1.OffsetY * m2.M22 + m2.OffsetY
            };
        }

        /// <summary>
        /// Angle, both scales and translation are each interpolated linearly with the same p, then
        /// recomposed by GetAffineTransformation.
        /// </summary>
        public static Matrix AffineInterpolate(double p, Matrix m1, Matrix m2)
        {
            var a1 = AffineExtractRotation(m1);
            var a2 = AffineExtractRotation(m2);

            var s1x = AffineExtractScaleX(m1);
            var s2x = AffineExtractScaleX(m2);

            var s1y = AffineExtractScaleY(m1);
            var s2y = AffineExtractScaleY(m2);

            var t1 = AffineExtractTranslation(m1);
            var t2 = AffineExtractTranslation(m2);

            var ai = a1 + ( a2 - a1 ) * p;

            var six = s1x + ( s2x - s1x ) * p;
            var siy = s1y + ( s2y - s1y ) * p;

            var ti = new Point( t1.X + ( t2.X - t1.X ) * p, t1.Y + ( t2.Y - t1.Y ) * p );

            return GetAffineTransformation(ai, six, siy, ti);
        }

        /// <summary>
        /// Row 1 is scaleX·(cos, sin) and row 2 is scaleY·(−sin, cos). For example, angle 90 with
        /// scales 2 and 1 gives M11 = 0, M12 = 2, M21 = -1, M22 = 0. The angle is first reduced
        /// modulo 360, keeping its sign.
        /// </summary>
        public static Matrix GetAffineTransformation(double angle, double scaleX, double scaleY, Point translation)
        {
            angle %= 360;

            double rad = angle * Math.PI / 180;
            var mat = new Matrix();
            var cos = Math.Cos(rad);
            var sin = Math.Sin(rad);

            mat.M11 = scaleX * cos;
            mat.M12 = scaleX * sin;

            mat.M21 = -scaleY * sin;
            mat.M22 = scaleY * cos;

            mat.OffsetX = translation.X;
            mat.OffsetY = translation.Y;

            return mat;
        }
    }
}
