/*
 * Static XY-plane geometry helpers on Vector3 values: angle conversion and rounding, direction
 * angles, rotation about a center, loop orientation and projection onto a line. GetTurnDirection
 * builds on GetDirectionAngle, which builds on ToDegrees, and RotatePoint rounds its output
 * through RoundTo. The helpers hold no state, and any output Z is copied from an input rather than
 * computed.
 */
using DiffCommon;
using System;
using System.Collections.Generic;
using System.Linq;

namespace BeamExport
{

    internal static class GeometryUtil
    {
        /// <summary>
        /// Number of decimals RotatePoint rounds its output coordinates to.
        /// </summary>
        internal const int DecimalDigits = 3;

        internal const double SmallEpsilon = 1E-06;

        internal const double Tolerance = 0.0001;

        internal const double ReferenceLength = 500.0;

        /// <summary>
        /// Rounds to 3 and then to 1 decimal, both away from zero. With mode 0, results above 180
        /// drop by 360, so 3π/2 (270) returns -90; other modes keep 270, and values at or below
        /// -180 are never shifted.
        /// </summary>
        internal static double ToDegrees(this double radians, int mode = 0)
        {
            double val = radians * 180.0 / 3.1415926535897931;
            val = Math.Round(val, 3, MidpointRounding.AwayFromZero);
            val = Math.Round(val, 1, MidpointRounding.AwayFromZero);
            if (val > 180.0 && mode == 0)
            {
                val -= 360.0;
            }
            return val;
        }

        internal static double ToRadians(this double degrees)
        {
            return degrees / 180.0 * 3.1415926535897931;
        }

        /// <summary>
        /// Snaps to an axis angle when dy or dx rounds to zero at 5 decimals, and coincident points
        /// give 0. Otherwise a negative dx adds π, so dx = -1, dy = -1 gives π/4 + π = 225, which
        /// ToDegrees wraps to -135; results stay in (-180, 180].
        /// </summary>
        internal static double GetDirectionAngle(Vector3 start, Vector3 end)
        {
            double dx = end.X - start.X;
            double dy = end.Y - start.Y;
            double result = 0.0;
            if (Math.Round(dy, 5) == 0.0)
            {
                result = ((start.X > end.X) ? 180.0 : 0.0);
            }
            else if (Math.Round(dx, 5) == 0.0)
            {
                result = ((start.Y > end.Y) ? (-90.0) : 90.0);
            }
            else
            {
                result = (ToDegrees((dx < 0.0) ? (Math.Atan(dy / dx) + 3.1415926535897931) : Math.Atan(dy / dx)));
            }
            return result;
        }

        /// <summary>
        /// Rotates counter-clockwise by angle degrees and writes X and Y back through ref, rounded;
        /// Z is untouched. Center (0,0), point (1,0) and angle 90 give (0,1).
        /// </summary>
        internal static void RotatePoint(Vector3 center, double angle, ref Vector3 point)
        {
            double radPerDegree = 0.0;
            double sin = 0.0;
            double cos = 0.0;
            double newX = 0.0;
            double newY = 0.0;
            double pointX = 0.0;
            double pointY = 0.0;
            double centerX = 0.0;
            double centerY = 0.0;
            centerX = center.X;
            centerY = center.Y;
            pointX = point.X;
            pointY = point.Y;
            radPerDegree = Math.Atan(1.0) * 4.0 / 180.0;
            sin = Math.Sin(angle * radPerDegree);
            cos = Math.Cos(angle * radPerDegree);
            newX = centerX + (pointX - centerX) * cos - (pointY - centerY) * sin;
            newY = centerY + (pointX - centerX) * sin + (pointY - centerY) * cos;
            point.X = RoundTo(newX, DecimalDigits);
            point.Y = RoundTo(newY, DecimalDigits);
        }

        /// <summary>
        /// Midpoints go away from zero, so 2.5 at 0 digits gives 3, not the default 2.
        /// </summary>
        internal static double RoundTo(double value, int digits)
        {
            value = Math.Round(value, digits, MidpointRounding.AwayFromZero);
            return value;
        }

        /// <summary>
        /// Takes the vertex nearest the bounding box's lower-left corner and compares its
        /// directions to its wrap-around neighbours. For (0,0), (1,0), (1,1), (0,1), next is at 0
        /// and prev at 90, so diff 90 gives 1; the reversed order gives -1.
        /// </summary>
        internal static int GetTurnDirection(List<Vector3> points)
        {
            double minX = double.MaxValue;
            double minY = double.MaxValue;
            double minDistance = double.MaxValue;
            double prevAngle = 0.0;
            double nextAngle = 0.0;
            double diff = 0.0;
            int cornerIndex = 0;
            if (points.Count < 3)
            {
                return 0;
            }
            // Consecutive pairs together cover every point, so this yields the bounding-box
            // minimum.
            for (int i = 0; i < points.Count - 1; i++)
            {
                minX = Math.Min(minX, Math.Min(points[i].X, points[i + 1].X));
                minY = Math.Min(minY, Math.Min(points[i].Y, points[i + 1].Y));
            }
            Vector3 lowerLeft = new Vector3(minX, minY, 0.0);
            for (int i = 0; i < points.Count; i++)
            {
                // With >=, a later vertex at an equal distance replaces an earlier one, so ties
                // pick the highest index.
                if (minDistance >= Math.Abs(lowerLeft.DistanceTo(points[i])))
                {
                    minDistance = Math.Abs(lowerLeft.DistanceTo(points[i]));
                    cornerIndex = i;
                }
            }
            int nextIndex;
            if (cornerIndex == points.Count - 1)
            {
                nextIndex = 0;
            }
            else
            {
                nextIndex = cornerIndex + 1;
            }
            int prevIndex;
            if (cornerIndex == 0)
            {
                prevIndex = points.Count - 1;
            }
            else
            {
                prevIndex = cornerIndex - 1;
            }
            Vector3 corner = points[cornerIndex];
            Vector3 next = points[nextIndex];
            Vector3 prev = points[prevIndex];
            prevAngle = GetDirectionAngle(corner, prev);
            nextAngle = GetDirectionAngle(corner, next);
            diff = prevAngle - nextAngle;
            if (diff > 0.0)
            {
                return 1;
            }
            if (diff < 0.0)
            {
                return -1;
            }
            return 0;
        }

        /// <summary>
        /// Finds the foot of the perpendicular on the infinite line, unclamped: line (0,0)-(10,0)
        /// with point (-2,5) gives (-2,0). Z comes from lineStart.
        /// </summary>
        internal static Vector3 ProjectOntoLine(Vector3 lineStart, Vector3 lineEnd, Vector3 point)
        {
            double projectedY = 0.0;
            double length = 0.0;
            Vector3 lineVector = lineEnd - lineStart;
            Vector3 pointVector = point - lineStart;
            Vector3 direction = lineVector.Normalized();
            length = pointVector.Dot(direction);
            double projectedX = lineStart.X + direction.X * length;
            projectedY = lineStart.Y + direction.Y * length;
            return new Vector3(projectedX, projectedY, lineStart.Z);
        }
    }
}
