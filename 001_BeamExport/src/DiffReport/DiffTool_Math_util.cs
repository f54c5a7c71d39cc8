using System;
using System.Collections.Generic;
using System.Linq;

namespace DiffReport
{
    internal class Matrix3x3
    {
        internal DiffCommon.Vector3 Column1;
        internal DiffCommon.Vector3 Column2;
        internal DiffCommon.Vector3 Column3;

        internal Matrix3x3(DiffCommon.Vector3 column1, DiffCommon.Vector3 column2, DiffCommon.Vector3 column3)
        {
            this.Column1 = column1;
            this.Column2 = column2;
            this.Column3 = column3;
        }

        internal double Determinant
        {
            get
            {
                return (0.0 + (this.Column1.X * this.Column2.Y * this.Column3.Z)) + (this.Column2.X * this.Column3.Y * this.Column1.Z) + (this.Column3.X * this.Column1.Y * this.Column2.Z) - (this.Column1.X * this.Column3.Y * this.Column2.Z) - (this.Column3.X * this.Column2.Y * this.Column1.Z) - (this.Column2.X * this.Column1.Y * this.Column3.Z);
            }
        }

        public static DiffCommon.Vector3 operator *(Matrix3x3 m, DiffCommon.Vector3 p)
        {
            return new DiffCommon.Vector3((((m.Column1.X * p.X) + (m.Column2.X * p.Y)) + (m.Column3.X * p.Z)), (((m.Column1.Y * p.X) + (m.Column2.Y * p.Y)) + (m.Column3.Y * p.Z)), (((m.Column1.Z * p.X) + (m.Column2.Z * p.Y)) + (m.Column3.Z * p.Z)));
        }

        internal Matrix3x3 Transpose()
        {
            return new Matrix3x3(new DiffCommon.Vector3(this.Column1.X, this.Column2.X, this.Column3.X), new DiffCommon.Vector3(this.Column1.Y, this.Column2.Y, this.Column3.Y), new DiffCommon.Vector3(this.Column1.Z, this.Column2.Z, this.Column3.Z));
        }
    }
    internal class GeometryUtils
    {
        internal static double Tolerance = 0.01;

        internal const double StandardGravity = 9.80665;

        internal const double SteelDensity = 7.85;

        internal static double MassToWeight(double mass)
        {
            return (mass * StandardGravity);
        }

        /// <summary>
        /// Returns true when the two segments pass within the tolerance of each other, and outputs
        /// the distances from A and from C to the closest points.
        /// </summary>
        internal static bool IntersectSegments(DiffCommon.Vector3 pointA, DiffCommon.Vector3 pointB, DiffCommon.Vector3 pointC, DiffCommon.Vector3 pointD, out bool isAtStart, out bool isAtEnd, out double distanceOnAB, out double distanceOnCD, bool checkRange = true, bool looseTolerance = false)
        {
            isAtStart = false;
            isAtEnd = false;
            distanceOnAB = 0.0;
            distanceOnCD = 0.0;
            double tolerance = 0.01;
            double lengthAB = (pointB - pointA).Length();//3d直線AB長さ
            double lengthCD = (pointD - pointC).Length();//3d直線CD長さ
            DiffCommon.Vector3 dirAB = (pointB - pointA).Normalized();//直線ABの単位ベクトル
            DiffCommon.Vector3 dirCD = (pointD - pointC).Normalized();//直線CDの単位ベクトル
            // Zero-length segments are rejected here, after Normalized() has already run on their
            // zero vectors above.
            if ((pointA - pointB).Length() < tolerance || (pointC - pointD).Length() < tolerance)
            { //線分ABもしくは線分CDが0のとき
                return false;
            }
            // Cross product of unit vectors shorter than 0.01 means the lines are parallel or
            // nearly so, within about 0.01 rad.
            if (dirAB.Cross(dirCD).Length() < tolerance)
            { //線分ABと線分CDが平行
                return false;
            }
            // The denominator equals the squared sine of the angle between the lines, so the
            // parallel check above keeps it away from zero.
            double denominator = 1.0 - Math.Pow(dirAB.Dot(dirCD), 2.0);
            DiffCommon.Vector3 vecAC = pointC - pointA;
            // Closest points of the two infinite lines, with d = dirAB·dirCD: distanceOnAB =
            // (dirAB·AC − d·dirCD·AC)/(1 − d²). Both distances are lengths along the unit
            // directions, not ratios.
            distanceOnAB = ((dirAB.Dot(vecAC) - (dirAB.Dot(dirCD) * dirCD.Dot(vecAC))) / denominator);
            distanceOnCD = ((-dirCD.Dot(vecAC) + (dirAB.Dot(dirCD) * dirAB.Dot(vecAC))) / denominator);
            DiffCommon.Vector3 closestOnAB = pointA + (distanceOnAB * dirAB);
            DiffCommon.Vector3 closestOnCD = pointC + (distanceOnCD * dirCD);
            // Endpoint and closest-approach checks use 0.1, or 50 when looseTolerance is set,
            // while the degenerate and parallel checks above use 0.01.
            tolerance = ((looseTolerance ? 50.0 : 0.1));
            if ((closestOnAB - closestOnCD).Length() < tolerance)
            {
                if (checkRange)
                {
                    // The range test lets each closest point lie up to the tolerance beyond either
                    // end of its segment.
                    if ((-tolerance <= distanceOnAB && distanceOnAB <= (lengthAB + tolerance)) && (-tolerance <= distanceOnCD && distanceOnCD <= (lengthCD + tolerance)))
                    {
                        // isAtStart and isAtEnd refer only to segment AB; they stay false when
                        // checkRange is off.
                        isAtStart = Math.Abs(distanceOnAB) < tolerance;
                        isAtEnd = Math.Abs(distanceOnAB - lengthAB) < tolerance;
                        return true;
                    }
                }
                else
                {
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// A point counts as on the plane when it is within 1.0 of it, a fixed limit that does not
        /// use Tolerance.
        /// </summary>
        internal static bool IsNearPlane(DiffCommon.Vector3 point, DiffCommon.Vector3 planePoint1, DiffCommon.Vector3 planePoint2, DiffCommon.Vector3 planePoint3)
        {
            return TriangleHeight(planePoint1, planePoint2, planePoint3, point) < 1.0;
        }

        /// <summary>
        /// Height of the apex above the plane of the three corners: the tetrahedron volume is
        /// |det|/6 and the base area is |cross|/2, so the height is 3·volume/area. Collinear
        /// corners give a zero area.
        /// </summary>
        internal static double TriangleHeight(DiffCommon.Vector3 corner1, DiffCommon.Vector3 corner2, DiffCommon.Vector3 corner3, DiffCommon.Vector3 apex)
        {
            Matrix3x3 edges = new Matrix3x3(corner1 - apex, corner2 - apex, corner3 - apex);
            double volume = Math.Abs(edges.Determinant) / 6.0;
            double area = ((corner2 - corner1).Cross(corner3 - corner1)).Length() / 2.0;
            return (volume / area) * 3.0;
        }

        /// <summary>
        /// Treats the points as a closed ring: the first point's predecessor is the last point, and
        /// the last point's successor is the first. A point is kept only when the incoming and
        /// outgoing unit directions differ by more than 0.01.
        /// </summary>
        internal static List<DiffCommon.Vector3> RemoveCollinearPoints(List<DiffCommon.Vector3> points)
        {
            List<DiffCommon.Vector3> result = new List<DiffCommon.Vector3>();
            // With three or fewer points the same list instance is returned, not a copy.
            if (points.Count <= 3)
            {
                return points;
            }
            for (int index = 0; index < points.Count; index++)
            {
                DiffCommon.Vector3 previous = (index == 0 ? points.Last<DiffCommon.Vector3>() : points[index - 1]);
                DiffCommon.Vector3 next = (index == points.Count - 1 ? points.First<DiffCommon.Vector3>() : points[index + 1]);
                DiffCommon.Vector3 dirIn = (points[index] - previous).Normalized();
                DiffCommon.Vector3 dirOut = (next - points[index]).Normalized();
                if ((dirIn - dirOut).Length() > 0.01)
                { //単位ベクトルの差が大きいとき
                    result.Add(points[index]);
                }
            }
            return result;
        }

        internal static bool ProjectOntoSegment(DiffCommon.Vector3 point, DiffCommon.Vector3 start, DiffCommon.Vector3 end, out double distance, out DiffCommon.Vector3 foot, out double ratio, bool includeEnds = false)
        {
            distance = 0.0;
            foot = new DiffCommon.Vector3(0.0, 0.0, 0.0);//Pからの垂線の足
            ratio = 0.0;
            DiffCommon.Vector3 segment = end - start;//直線ABのベクトル
            DiffCommon.Vector3 toPoint = point - start;//点Aから点Pまでのベクトル
            if (segment.Length() < Tolerance)
            {//線分の距離が0に近いとき
                return false;
            }
            distance = segment.Cross(toPoint).Length() / segment.Length();//点Pから直線ABまでの距離
            // ratio is the position of the foot as a fraction of the segment: 0 at start, 1 at
            // end. For example, start (0,0,0), end (10,0,0) and point (4,3,0) give ratio 0.4,
            // distance 3 and foot (4,0,0).
            ratio = segment.Dot(toPoint) / Math.Pow(segment.Length(), 2.0); //内積によるベクトルABとの長さの比率(0<=ratio<=1のとき垂線の足は線分内)
            double along = segment.Dot(toPoint) / segment.Length(); //点Aから垂線の足までの距離
            foot = start + (along * segment.Normalized());//垂線の足のベクトル・点Pからの垂線の足
            // Values very close to 0 or 1 are snapped so that the includeEnds comparisons treat a
            // point at an endpoint consistently.
            if (Math.Abs(ratio) < 1E-07)
            {
                ratio = 0.0;
            }
            if (Math.Abs((1.0 - ratio)) < 1E-08)
            {
                ratio = 1.0;
            }
            if (includeEnds)
            {
                return 0.0 <= ratio && ratio <= 1.0;
            }
            // Without includeEnds, a foot exactly at an endpoint counts as outside the segment.
            // The outputs are set even when false is returned.
            return 0.0 < ratio && ratio < 1.0;
        }

        internal static double AngleBetween(DiffCommon.Vector3 vector1, DiffCommon.Vector3 vector2, bool inDegrees = false)
        {
            vector1 = vector1.Normalized();
            vector2 = vector2.Normalized();
            double angle, dot;
            dot = vector1.Dot(vector2);
            // atan2(|cross|, dot) gives an unsigned angle in [0, π] and stays accurate near 0 and
            // π, unlike acos.
            angle = Math.Atan2(vector1.Cross(vector2).Length(), dot);
            if (inDegrees)
            {//度数法
                angle *= 180.0 / Math.PI;
            }
            return angle;
        }

        internal static double PolygonArea(List<DiffCommon.Vector3> points)
        {
            if (points.Count <= 2)
            {
                return 0.0;
            }
            List<DiffCommon.Vector3> planar = new List<DiffCommon.Vector3>();
            // When every Z is exactly equal, the shoelace formula is applied to X and Y directly.
            // Otherwise the points are first moved into a local frame built from the first, second
            // and last points.
            if (points.Select<DiffCommon.Vector3, double>(o => o.Z).Distinct().Count() == 1)
            {
                planar = points;
            }
            else
            {
                DiffCommon.Vector3 axisX = (points[1] - points[0]).Normalized();
                DiffCommon.Vector3 axisY = (points.Last() - points[0]).Normalized();
                DiffCommon.Vector3 axisZ = axisX.Cross(axisY).Normalized();
                // Recomputing Y from Z×X makes the frame orthonormal; the transposed matrix then
                // maps world coordinates into the local frame, with the local Z near zero for
                // planar input.
                axisY = axisZ.Cross(axisX);
                Matrix3x3 m3 = new Matrix3x3(axisX, axisY, axisZ).Transpose();
                DiffCommon.Vector3 offset = -points[0];
                System.Func<DiffCommon.Vector3, DiffCommon.Vector3> sel = p => m3 * (p + offset);
                planar = points.Select(sel).ToList();
            }
            double result = 0.0;
            foreach ((DiffCommon.Vector3 p, int i) in planar.Select((point, index) => (point, index)))
            {
                DiffCommon.Vector3 p1 = (i == planar.Count - 1 ? planar[0] : planar[i + 1]);
                // Shoelace term, wrapping from the last point back to the first. For the unit
                // square, the sum is 2, and halved gives area 1.
                result += ((p.X * p1.Y) - (p1.X * p.Y));
            }
            result = Math.Abs(result) / 2.0;
            return result;
        }

        /// <summary>
        /// Rodrigues rotation of the point about the line from axisStart to axisEnd; the angle is
        /// given in degrees. A zero-length axis leaves v without a usable direction.
        /// </summary>
        internal static DiffCommon.Vector3 RotatePointAroundAxis(DiffCommon.Vector3 point, DiffCommon.Vector3 axisStart, DiffCommon.Vector3 axisEnd, double angleDegrees)
        {
            DiffCommon.Vector3 r = point - axisStart;
            DiffCommon.Vector3 v = (axisEnd - axisStart).Normalized();
            double theta = ToRadians(angleDegrees);
            double[,] faces = new double[3, 3];
            faces[0, 0] = Math.Cos(theta) + (Math.Pow(v.X, 2.0) * (1.0 - Math.Cos(theta)));
            faces[0, 1] = ((v.X * v.Y * (1.0 - Math.Cos(theta))) - (v.Z * Math.Sin(theta)));
            faces[0, 2] = ((v.X * v.Z * (1.0 - Math.Cos(theta))) + (v.Y * Math.Sin(theta)));
            faces[1, 0] = ((v.Y * v.X * (1.0 - Math.Cos(theta))) + (v.Z * Math.Sin(theta)));
            faces[1, 1] = Math.Cos(theta) + (Math.Pow(v.Y, 2.0) * (1.0 - Math.Cos(theta)));
            faces[1, 2] = ((v.Y * v.Z * (1.0 - Math.Cos(theta))) - (v.X * Math.Sin(theta)));
            faces[2, 0] = ((v.Z * v.X * (1.0 - Math.Cos(theta))) - (v.Y * Math.Sin(theta)));
            faces[2, 1] = ((v.Z * v.Y * (1.0 - Math.Cos(theta))) + (v.X * Math.Sin(theta)));
            faces[2, 2] = Math.Cos(theta) + (Math.Pow(v.Z, 2.0) * (1.0 - Math.Cos(theta)));
            return axisStart + new DiffCommon.Vector3(faces[0, 0] * r.X + faces[0, 1] * r.Y + faces[0, 2] * r.Z, faces[1, 0] * r.X + faces[1, 1] * r.Y + faces[1, 2] * r.Z, faces[2, 0] * r.X + faces[2, 1] * r.Y + faces[2, 2] * r.Z);
        }

        internal class Interval
        {
            internal double Start;

            internal double End;

            /// <summary>
            /// The endpoints are stored in order, so Start ≤ End always holds.
            /// </summary>
            internal Interval(double value1, double value2)
            {
                this.Start = Math.Min(value1, value2);
                this.End = Math.Max(value1, value2);
            }

            internal bool IsSameAs(Interval other)
            {
                return ((other.Start == this.Start) && (other.End == this.End));
            }

            internal double Length
            {
                get
                {
                    return Math.Abs(this.End - this.Start);
                }
            }
        }

        /// <summary>
        /// Returns zero, one or two pieces of source left after removing cut. Pieces 0.00001 long
        /// or shorter are dropped; for example, [0,10] minus [3,5] gives [0,3] and [5,10].
        /// </summary>
        internal static List<Interval> SubtractInterval(Interval source, Interval cut)
        {
            double va = source.Start;
            double na = source.End;
            double vb = cut.Start;
            double nb = cut.End;
            List<Interval> result = new List<Interval>();
            if (vb < va)
            {
                if (nb < va)
                {
                    result = new List<Interval>() { new Interval(va, na) };
                }
                else if (nb < na)
                {
                    result = new List<Interval>() { new Interval(nb, na) };
                }
                else
                {
                    result = new List<Interval>();
                }
            }
            else if (vb < na)
            {
                if (nb < na)
                {
                    result = new List<Interval>() { new Interval(va, vb), new Interval(nb, na) };
                }
                else
                {
                    result = new List<Interval>() { new Interval(va, vb) };
                }
            }
            else
            {
                result = new List<Interval>() { new Interval(va, na) };
            }
            return result.Where(o => Math.Abs(o.Start - o.End) > 0.00001).ToList();
        }

        internal static List<Interval> SubtractIntervalList(List<Interval> sources, Interval cut)
        {
            List<Interval> result = new List<Interval>();
            for (int i = 0; i < sources.Count(); i++)
            {
                // Union compares Interval instances by reference, so equal pieces from different
                // sources are not merged.
                result = result.Union(SubtractInterval(sources[i], cut)).ToList();
            }
            return result;
        }

        internal static bool TryGetIntersection(Interval first, Interval second, out Interval intersection)
        {
            intersection = new Interval(0.0, 0.0);
            return TryGetRangeIntersection(first.Start, first.End, second.Start, second.End, out intersection.Start, out intersection.End);
        }

        /// <summary>
        /// Assumes each pair is ordered start ≤ end. Ranges that only touch give false, because the
        /// comparisons are strict.
        /// </summary>
        internal static bool TryGetRangeIntersection(double start1, double end1, double start2, double end2, out double start, out double end)
        {
            start = 0.0;
            end = 0.0;
            if (start2 < start1)
            {
                if (start1 < end2)
                {
                    start = start1;
                    end = Math.Min(end2, end1);
                    return true;
                }
                return false;
            }
            if (start2 < end1)
            {
                start = start2;
                end = Math.Min(end2, end1);
                return true;
            }
            return false;
        }

        /// <summary>
        /// Only checks that each point in points1 has some point of points2 within the tolerance.
        /// One point of points2 may match several points of points1.
        /// </summary>
        internal static bool ArePointsMatched(DiffCommon.Vector3[] points1, DiffCommon.Vector3[] points2, double tolerance = 1.0)
        {
            int i, j;
            bool[] rslt = new bool[points1.Count()];
            if (points1.Count() != points2.Count())
            {
                return false;
            }
            for (i = 0; i < rslt.Count(); i++)
            {
                rslt[i] = false;
            }
            for (i = 0; i < points1.Count(); i++)
            {
                for (j = 0; j < points2.Count(); j++)
                {
                    if (points1[i].DistanceTo(points2[j]) <= tolerance)
                    {
                        rslt[i] = true;
                        break;
                    }
                }
            }
            for (i = 0; i < rslt.Count(); i++)
            {
                if (rslt[i] == false)
                {
                    return false;
                }
            }
            return true;
        }

        internal static double InterpolateY(DiffCommon.Vector3 point1, DiffCommon.Vector3 point2, double x)
        {
            if (x == point1.X)
            {
                return point1.Y;
            }
            if (x == point2.X)
            {
                return point2.Y;
            }
            // X values closer together than 0.001 return point1.Y, which avoids division by a
            // near-zero X difference.
            if (Math.Abs(point2.X - point1.X) < 0.001)
            {
                return point1.Y;
            }
            return point1.Y + (point2.Y - point1.Y) * (x - point1.X) / (point2.X - point1.X);
        }

        internal static double InterpolateYFromScalars(double x1, double x2, double y1, double y2, double x)
        {
            return InterpolateY(new DiffCommon.Vector3(x1, y1, 0d), new DiffCommon.Vector3(x2, y2, 0d), x);
        }

        internal static double ToRadians(double degrees)
        {
            return degrees * Math.PI / 180.0;
        }

        internal static double ToDegrees(double radians)
        {
            return (radians * 180.0 / Math.PI);
        }

        /// <summary>
        /// digits counts the integer place as one decimal digit: digits 2 rounds up to one decimal,
        /// so 1.23 becomes 1.3. digits ≤ 1 rounds up to a whole number. Values with fewer than
        /// digits decimals are returned as they are.
        /// </summary>
        internal static double CeilToDecimals(double value, int digits = 1)
        {
            if (digits <= 1)
            {
                return Math.Ceiling(value);
            }
            if (CountDecimals(value) < digits)
            {
                return value;
            }
            int factor = (int)Math.Pow(10d, digits - 1);
            return Math.Ceiling(value * factor) / factor;
        }

        private static int CountDecimals(double value)
        {
            string s = value.ToString(BeamExport.StringTable.Fragment336()).TrimEnd('0');
            int i = s.IndexOf('.');
            if (i != -1)
            {
                return s.Substring(i + 1).Length;
            }
            return 0;
        }

        /// <summary>
        /// Index mapping: 2→0, 1→3, 0→2, and any other value →1.
        /// </summary>
        internal static int MapEdgeIndex(int index)
        {
            switch (index)
            {
                case 2:
                    return 0;
                case 1:
                    return 3;
                case 0:
                    return 2;
                default:
                    return 1;
            }
        }

        /// <summary>
        /// An unweighted mean of the vertices, not the area centroid. An empty list makes Average
        /// throw.
        /// </summary>
        internal static DiffCommon.Vector3 Centroid(List<DiffCommon.Vector3> points)
        {
            return new DiffCommon.Vector3(points.Average(o => o.X), points.Average(o => o.Y), points.Average(o => o.Z));
        }

        /// <summary>
        /// Plane coefficients in the form A·x + B·y + C·z + D = 0 for the horizontal plane z =
        /// height.
        /// </summary>
        internal static void HorizontalPlaneCoefficients(double height, out double coefA, out double coefB, out double coefC, out double coefD)
        {
            coefA = 0.0;
            coefB = 0.0;
            coefC = 1.0;
            coefD = -height;
        }

        internal static bool CrossLinePlaneIntersection(DiffCommon.Vector3 lineStart, DiffCommon.Vector3 lineEnd, double planeA, double planeB, double planeC, double planeD, out DiffCommon.Vector3 intersection)
        {
            double x = 0d, y = 0d, z = 0d;
            // A result of −1 from CalcCrossLinePlane is treated as no intersection; the point is
            // returned either way.
            bool result = GarroLor.CoordTool.CalcCrossLinePlane(lineStart.X, lineStart.Y, lineStart.Z, lineEnd.X, lineEnd.Y, lineEnd.Z, planeA, planeB, planeC, planeD, ref x, ref y, ref z) != -1;
            intersection = new DiffCommon.Vector3(x, y, z);
            return result;
        }
    }
}
