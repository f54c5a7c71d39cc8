/*
 * Plane geometry helpers on the X and Y of DiffCommon.Vector3: direction angles in degrees, signed
 * point-to-line distance and offsetting a point along a direction. Angle hands its points to
 * DirectionAngle. DirectionAngle settles axis-aligned segments with a tolerance. Otherwise it
 * takes SlopeAngle's tilt, folded into -90 to 90, and turns it into a full-circle direction.
 */
using DiffCommon;
using System;
using System.Linq;

namespace BeamExport
{
    class PlanarGeometry
    {
        /// <summary>
        ///  引数の二点がなす角度を求める(度)(0.0～360.0)
        /// </summary>
        public static double Angle(DiffCommon.Vector3 from, DiffCommon.Vector3 to)
        {
            return DirectionAngle(from.X, from.Y, to.X, to.Y);
        }
        public static double DirectionAngle(double f_x, double f_y, double t_x, double t_y)
        {
            double EPS = 0.0001;
            double dAngle = 0;
            // Segments within EPS of vertical or horizontal snap to exact axis angles; identical
            // points land in this first branch and give 270.
            if (Math.Abs(f_x - t_x) < EPS)
            {
                dAngle = (f_y < t_y) ? 90 : 270;
                return dAngle;
            }
            else if (Math.Abs(f_y - t_y) < EPS)
            {
                dAngle = (f_x < t_x) ? 0 : 180; ;
                return dAngle;
            }

            dAngle = SlopeAngle(f_x, f_y, t_x, t_y);

            // SlopeAngle gives only the tilt, so leftward segments are turned 180 degrees; e.g.
            // (0,0) to (-1,-1): slope 45, plus 180 gives 225.
            if (t_x < f_x)
            {
                dAngle += 180;
            }
            // A rightward, downward segment has a negative slope; e.g. (0,0) to (1,-1) gives -45,
            // which becomes 315.
            if (dAngle < 0.0)
            {
                dAngle += 360;
            }
            return dAngle;
        }

        public static double SlopeAngle(double f_x, double f_y, double t_x, double t_y)
        {
            double dx = t_x - f_x;
            double dy = t_y - f_y;
            double dResult = 0;
            // These are exact zero checks; when both components are zero, the dy check wins and 0
            // is returned.
            if (dy == 0.0)
            {
                return 0.0;
            }
            if (dx == 0.0)
            {
                return 90.0;
            }

            // Whichever component is larger in size picks the formula; the steeper case is
            // measured from the Y axis and subtracted from 90.
            if (Math.Abs(dx) >= Math.Abs(dy))
            {
                dResult = Math.Atan2(dy, dx) * 180.0 / Math.PI;
            }
            else
            {
                dResult = 90.0 - Math.Atan2(dx, dy) * 180.0 / Math.PI;
            }

            // Folding into -90 to 90 makes opposite directions share one tilt value.
            while (dResult < -90.0)
            {
                dResult += 180;
            }
            while (dResult > 90.0)
            {
                dResult -= 180;
            }
            return dResult;
        }


        /// <summary>
        /// 点(c_x, c_y)から直線(f_x, f_y)-(t_x, t_y)までの符号付き距離を求める
        /// (符号は点が直線のどちら側にあるかを表す)
        /// </summary>
        public static double DistanceToLine(DiffCommon.Vector3 P0, DiffCommon.Vector3 P1, DiffCommon.Vector3 P2)
        {
            return DistanceToLine(P0.X, P0.Y, P1.X, P1.Y, P2.X, P2.Y);
        }

        public static double DistanceToLine(double f_x, double f_y, double t_x, double t_y, double c_x, double c_y)
        {
            /* 直線の式は、 Ax+By+C=0に正規化しており、
             * (c_x, c_y) から、直線 (f_x,f_y) - (t_x,t_y) に垂線を降ろしたときの交点をtとすると、
             * 条件 t_x = Ax, t_y = Ax より、
             *  A(c_x - Ax) + B(c_y - By) + C = 0
             *
             *  また、 (f_x,f_y) - (t_x,t_y) の法線ベクトルは、[-(t_y-f_y), (t_x-f_x)]
             *  (t_y-f_y) x B - (t_x-f_x) x A = 0 となる
             *
             *  (x - f_x)/(t_x - f_x) = (y - f_y)/(t_y - f_y)  から
             *
             *  (t_y - f_y)*x - (t_x - f_x)*y + f_x*(t_y - f_y) - f_y*(t_x -f_x) = 0
             *  より、
             *  A = -(t_y - f_y), B = (t_x - f_x), C = (f_x*(t_y - f_y) - f_y*(t_x -f_x)
             * */

            double dA;
            double dB;
            double dRet;

            dA = -(t_y - f_y);
            dB = (t_x - f_x);
            // Coincident end points define no line, so the unsigned distance to the start point is
            // returned instead.
            if (dA == 0.0 && dB == 0.0)
            {
                dRet = Math.Sqrt((c_x - f_x) * (c_x - f_x) + (c_y - f_y) * (c_y - f_y));
            }
            else
            {
                // Positive left of the from-to direction; e.g. from (0,0) to (1,0): A=0, B=1, C=0,
                // so point (0,2) gives 2 and (0,-2) gives -2.
                dRet = (dA * c_x + dB * c_y + (f_x * (t_y - f_y) - f_y * (t_x - f_x))) / Math.Sqrt(dA * dA + dB * dB);
            }
            return dRet;
        }

        /// <summary>
        /// 点M0から、M1からM2へ向かう方向に距離distだけ移動した座標を求める(平面上)
        /// </summary>
        public static DiffCommon.Vector3 OffsetPoint(DiffCommon.Vector3 M0, DiffCommon.Vector3 M1, DiffCommon.Vector3 M2, double dist)
        {
            // All three points go through ToPlanar before the offset.
            return OffsetPointByVector(M0.ToPlanar(), M1.ToPlanar(), M2.ToPlanar(), dist);
        }

        public static DiffCommon.Vector3 OffsetPointByVector(DiffCommon.Vector3 start, DiffCommon.Vector3 from, DiffCommon.Vector3 to, double dist)
        {
            // Only the direction from 'from' to 'to' is used, through Normalized, scaled by dist
            // and added to start.
            return start + ((to - from).Normalized() * dist);
        }
    }
}
