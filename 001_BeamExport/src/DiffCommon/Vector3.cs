/*
 * Represents a mutable 3D point or vector and supplies the geometry used on it: arithmetic,
 * products, lengths, angles, projection onto lines, 2D segment intersection and affine transforms
 * from a 4x3 array. Scaling, division, Length and DistanceTo round to seven decimals, while
 * addition and subtraction do not, so results built from them can carry differently rounded parts.
 * Transform and TransformInverse share SplitMatrix and InvertMatrix3 and are inverses of each
 * other. Other members map coordinates to cells of a jagged string table, format coordinates as
 * text, draw on a Graphics surface, and write or read three doubles with binary streams in X, Y, Z
 * order.
 */
using System;
using System.Linq;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using FarPoint.Win.Spread;
using BeamExport;

namespace DiffCommon {
  public class Vector3 {
    /// <summary>
    /// Shared by the scaling and division operators, Length and DistanceTo, so vectors and lengths
    /// they return have at most seven decimals.
    /// </summary>
    private const int RoundDigits = 7;          //반올림 자릿수
    private const double MinLength = 0.01;   //선분 길이가 이 값보다 작으면 0으로 간주.
    internal double X;
    internal double Y;
    internal double Z;

    /// <summary>
    /// Each access builds a new instance, so callers may change the returned vector without
    /// affecting later calls.
    /// </summary>
    internal static Vector3 BasisX => new Vector3(1, 0, 0);

    internal static Vector3 BasisY => new Vector3(0, 1, 0);

    internal static Vector3 BasisZ => new Vector3(0, 0, 1);

    internal Vector3(double x = 0, double y = 0, double z = 0) {
      X = x;

      Y = y;

      Z = z;

    }

    internal Vector3(Vector3 paste) {
      X = paste.X;

      Y = paste.Y;

      Z = paste.Z;

    }

    public static Vector3 operator *(Vector3 a, double b) => new Vector3(a.X * b, a.Y * b, a.Z * b).RoundTo(RoundDigits);

    public static Vector3 operator *(double b, Vector3 a) => (a * b);

    /// <summary>
    /// Dividing by zero yields the zero vector instead of infinities or NaN, which Normalized
    /// relies on for zero-length input.
    /// </summary>
    public static Vector3 operator /(Vector3 a, double b) {
      if (b == 0)
        return new Vector3(0, 0, 0);
      else
        return new Vector3(a.X / b, a.Y / b, a.Z / b).RoundTo(RoundDigits);
    }

    /// <summary>
    /// Unlike scaling and division, the sum and difference are not rounded.
    /// </summary>
    public static Vector3 operator +(Vector3 a, Vector3 b) => new Vector3(a.X + b.X, a.Y + b.Y, a.Z + b.Z);

    public static Vector3 operator -(Vector3 a, Vector3 b) => new Vector3(a.X - b.X, a.Y - b.Y, a.Z - b.Z);

    public static Vector3 operator -(Vector3 a) => new Vector3(-a.X, -a.Y, -a.Z);

    internal Vector3 Cross(Vector3 a)     //두 객체의 외적
      => new Vector3(Y * a.Z - Z * a.Y, Z * a.X - X * a.Z, X * a.Y - Y * a.X);

    internal double Dot(Vector3 a)   //두 객체 내적,,
      => X * a.X + Y * a.Y + Z * a.Z;

    /// <summary>
    /// Because the result is rounded to seven decimals, any vector shorter than 5e-8 reports length
    /// 0.
    /// </summary>
    internal double Length()        //벡터 길이
    {
      double dis = Math.Sqrt(X * X + Y * Y + Z * Z);

      return RoundValue(dis);
    }

    /// <summary>
    /// A vector whose rounded length is 0 gives the zero vector; otherwise each component is
    /// divided by the length and rounded, so the result is unit length only to about seven
    /// decimals.
    /// </summary>
    internal Vector3 Normalized()    //벡터 단위화.
    {
      double r = this.Length();

      if (r == 0)
        return new Vector3(0, 0, 0);
      else
        return this / r;
    }

    /// <summary>
    /// Rotates counterclockwise about the Z axis by a radians and always sets Z to 0, so a Z
    /// component is dropped, not kept.
    /// </summary>
    internal Vector3 RotateZ(double a) {
      return new Vector3(Math.Cos(a) * X - Math.Sin(a) * Y, Math.Sin(a) * X + Math.Cos(a) * Y, 0);
    }

    internal double DistanceTo(Vector3 a)    //점과 점 거리.
    {
      double a1 = this.X - a.X;

      double a2 = this.Y - a.Y;

      double a3 = this.Z - a.Z;

      double num = Math.Sqrt(a1 * a1 + a2 * a2 + a3 * a3);

      return RoundValue(num);
    }

    /// <summary>
    /// The comparison is strict, so a distance exactly equal to the tolerance fails; the default of
    /// 10 is the tolerance used by SameSequence and MatchesAsSet.
    /// </summary>
    internal bool IsWithin(Vector3 a, double tolerance = 10) {
      return (DistanceTo(a) < tolerance) ? true : false;
    }

    /// <summary>
    /// Rounds twice, first to nine decimals and then to i, so tiny binary noise cannot tip the
    /// final digit; e.g. 0.12345674999999999 becomes 0.12345675 and then 0.1234568.
    /// </summary>
    internal Vector3 RoundTo(int i) {
      double x = Math.Round(X, 9, MidpointRounding.AwayFromZero);

      double y = Math.Round(Y, 9, MidpointRounding.AwayFromZero);

      double z = Math.Round(Z, 9, MidpointRounding.AwayFromZero);



      double vx = Math.Round(x, i, MidpointRounding.AwayFromZero);

      y = Math.Round(y, i, MidpointRounding.AwayFromZero);

      z = Math.Round(z, i, MidpointRounding.AwayFromZero);



      return new Vector3(vx, y, z);

    }

    internal string ToFormattedString(string format = "0.00000") {
      return BeamExport.StringTable.LoadText_398_2() + X.ToString(format) + BeamExport.StringTable.Fragment317() + Y.ToString(format) + BeamExport.StringTable.Fragment317() + Z.ToString(format) + BeamExport.StringTable.Fragment318();
    }

    /// <summary>
    /// With ignore set, the Z component is left out and only X and Y are written.
    /// </summary>
    internal string ToText(bool ignore = false) {
      if (ignore == false)
        return BeamExport.StringTable.LoadText_398_2() + FormatNumber(X) + BeamExport.StringTable.Fragment317() + FormatNumber(Y) + BeamExport.StringTable.Fragment317() + FormatNumber(Z) + BeamExport.StringTable.Fragment318();

      return BeamExport.StringTable.LoadText_398_2() + FormatNumber(X) + BeamExport.StringTable.Fragment317() + FormatNumber(Y) + BeamExport.StringTable.Fragment318();
    }

    private double RoundValue(double num) {
      num = Math.Round(num, RoundDigits, MidpointRounding.AwayFromZero);

      return num;
    }

    internal double AngleTo(Vector3 cmp)       //두 벡터의 각도
    {
      Vector3 va = this.Normalized();

      Vector3 vb = cmp.Normalized();

      // The components of each unit vector are rounded, so the dot product can land just outside
      // -1..1, where Math.Acos would return NaN; clamping keeps the result in 0..π.
      double temp = va.Dot(vb);//acos 범위(-1 ~ 1)로 보정.

      temp = temp > 1 ? 1 : temp;

      temp = temp < -1 ? -1 : temp;



      return Math.Acos(temp);
    }

    internal double SignedAngleTo(Vector3 a, bool blnDegree = false)  //두 벡터 사잇각
    {
      Vector3 va = this.Normalized();

      Vector3 vb = a.Normalized();

      double dot = va.Dot(vb);

      // Atan2 of the cross length against the dot gives the same 0..π angle as Acos, and it stays
      // accurate when the vectors are nearly parallel or opposite; 57.29577951308232 converts
      // radians to degrees.
      double returnAngle = Math.Atan2(va.Cross(vb).Length(), dot);

      if (blnDegree)
        returnAngle *= 57.29577951308232;



      return returnAngle;
    }

    /// <summary>
    /// The angle to +X is taken by Acos, then negated when Y is negative, giving -π..π; e.g.
    /// (0,-1,0) yields -π/2. A zero vector normalizes to zero and so yields π/2.
    /// </summary>
    internal double AngleFromXAxis(bool blnDegree = false) {
      double angle = Math.Acos(this.Normalized().Dot(new Vector3(1, 0, 0)));

      if (Y < 0)
        angle *= -1;

      if (blnDegree)
        angle *= 57.29577951308232;

      return angle;
    }

    internal Vector3 Clone()    //같은 객체를 new로 생성할 때.
      => new Vector3(X, Y, Z);

    /// <summary>
    /// Returns the foot of the perpendicular on the infinite line; mu is not clamped, so the result
    /// may lie beyond either end. Example: start (0,0,0), end (10,0,0), point (5,3,0) gives mu =
    /// 50/100 = 0.5 and result (5,0,0).
    /// </summary>
    internal static Vector3 ProjectOntoLine(Vector3 point, Vector3 start, Vector3 end) {
      Vector3 v = end - start;

      Vector3 w = point - start;



      // A segment shorter than MinLength has no usable direction, so the start instance itself is
      // returned.
      if (v.Length() < MinLength)
        return start;



      double mu = v.Dot(w) / Math.Pow(v.Length(), 2);



      return start + mu * v;
    }

    /// <summary>
    /// On success d holds the perpendicular distance to the infinite line, and it is set even when
    /// false is returned for a foot outside the segment; it is left untouched only for a degenerate
    /// segment.
    /// </summary>
    internal static bool TryDistanceToLine(Vector3 point, Vector3 start, Vector3 end, ref double d, bool slineonly = false) {
      Vector3 v = end - start;

      Vector3 w = point - start;



      if (v.Length() < MinLength)
        return false;



      d = v.Cross(w).Length() / v.Length();



      double mu = v.Dot(w) / Math.Pow(v.Length(), 2);



      // With slineonly, a foot exactly on an endpoint (mu 0 or 1) counts; otherwise only strictly
      // interior feet do.
      if (slineonly)
        if (0 <= mu && mu <= 1)
          return true;

      if (0 < mu && mu < 1)
        return true;

      return false;
    }

    internal static bool TryProjectOnLine(Vector3 point, Vector3 start, Vector3 end, out double d, out Vector3 pt, out double mu, bool slineonly = false) {
      // All outputs are zeroed first, so a degenerate segment returns false with d 0, pt at the
      // origin and mu 0.
      d = 0;

      pt = new Vector3(0, 0, 0);

      mu = 0;

      Vector3 v = end - start;

      Vector3 w = point - start;



      if (v.Length() < MinLength)
        return false;



      d = v.Cross(w).Length() / v.Length();



      mu = v.Dot(w) / Math.Pow(v.Length(), 2);

      // mu2 is the projected distance along the unit direction, so pt equals start + mu·v apart
      // from rounding.
      double mu2 = v.Dot(w) / v.Length();

      pt = (start + mu2 * v.Normalized());



      // mu is snapped to exactly 0 or 1 when within 1e-7 or 1e-8, so a point on an endpoint passes
      // the slineonly check despite floating error.
      if (Math.Abs(mu) < 1E-07)
        mu = 0;

      if (Math.Abs(1 - mu) < 1E-08)
        mu = 1;



      if (slineonly)
        return 0 <= mu && mu <= 1;

      return 0 < mu && mu < 1;
    }

    /// <summary>
    /// X selects the row and Y the column. A coordinate whose text is not a whole number fails to
    /// parse and leaves index 0. An index past the end, a negative index or any other exception
    /// gives an empty string.
    /// </summary>
    internal string LookupCell(string[][] s) {
      string temp = "";

      try {
        int a;

        int.TryParse(X.ToString(), out a);



        int b;

        int.TryParse(Y.ToString(), out b);



        if (s.Count() - 1 < a || s[a].Count() - 1 < b)
          return "";

        temp = s[a][b];



        return temp;
      }
      catch {
        temp = "";

        return temp;
      }
    }

    internal double LookupNumber(string[][] s) {
      double temp = 0;

      // An empty or non-numeric cell leaves temp at 0.
      double.TryParse(LookupCell(s), out temp);



      return temp;
    }

    internal string ToRoundedString(bool round = false) {
      if (round == false)
        return string.Format(BeamExport.StringTable.Fragment316(), this.X, this.Y, this.Z);

      return string.Format(BeamExport.StringTable.Fragment316(), Math.Round(this.X), Math.Round(this.Y), Math.Round(this.Z));

    }

    //point cloud와 range data의 좌표들 비교
    internal static bool SameSequence(Vector3[] s, Vector3[] d) {
      if (s.Count() != d.Count())
        return false;



      for (int i = 0; i < s.Count(); i++)
        if (!s[i].IsWithin(d[i]))
          return false;

      return true;
    }

    //point cloud를 기준으로 range data가 point cloud의 모든 점을 포함하는가 보는 것!
    internal static bool MatchesAsSet(Vector3[] s, Vector3[] d) {
      if (s.Count() != d.Count())
        return false;



      bool[] bcheck = new bool[s.Count()];



      for (int i = 0; i < bcheck.Count(); i++)
        bcheck[i] = false;



      for (int i = 0; i < s.Count(); i++)       //점군 기준으로 체크, 구해진 점의 정렬이 다를 경우를 고려하여 포인트가 같은가 확인.
        for (int j = 0; j < d.Count(); j++)
          if (s[i].IsWithin(d[j]))   //일정 오차 내에 있는 점이있으면 체크.
          {
            bcheck[j] = true;

            break;
          }

      for (int i = 0; i < bcheck.Count(); i++)      //체크되지 않은 점이 있다면 false
        if (!bcheck[i])
          return false;

      return true;
    }

    /// <summary>
    /// Z is dropped and the coordinates are narrowed to float.
    /// </summary>
    internal PointF ToPointF() {
      return new PointF((float)X, (float)Y);
    }

    /// <summary>
    /// 회전정보로 새로운 벡터를 구함.
    /// </summary>
    internal Vector3 TransformTransposed(double[,] r) {
      Vector3 rv = new Vector3(0, 0, 0);

      double[,] m;

      Vector3 d;



      SplitMatrix(r, out m, out d);



      rv.X = m[0, 0] * this.X + m[1, 0] * this.Y + m[2, 0] * this.Z;

      rv.Y = m[0, 1] * this.X + m[1, 1] * this.Y + m[2, 1] * this.Z;

      rv.Z = m[0, 2] * this.X + m[1, 2] * this.Y + m[2, 2] * this.Z;



      return rv + d;//translation로 이동까지 해줌.

    }

    /// <summary>
    /// 회전정보로 원래의 정보 벡터를 구함.
    /// </summary>
    internal Vector3 Transform(double[,] r) {
      Vector3 rv = new Vector3(0, 0, 0);

      double[,] m;

      Vector3 d;



      SplitMatrix(r, out m, out d);



      rv.X = m[0, 0] * this.X + m[0, 1] * this.Y + m[0, 2] * this.Z;

      rv.Y = m[1, 0] * this.X + m[1, 1] * this.Y + m[1, 2] * this.Z;

      rv.Z = m[2, 0] * this.X + m[2, 1] * this.Y + m[2, 2] * this.Z;



      return rv + d;//translation로 이동까지 해줌.

    }

    /// <summary>
    /// 회전 행렬의 역행렬로 벡터를 변환함.
    /// </summary>
    /// <param name="r">회전 및 이동 행렬.</param>
    internal Vector3 TransformInverse(double[,] r) {
      Vector3 rv = new Vector3(0, 0, 0);

      double[,] m;

      Vector3 d;



      SplitMatrix(r, out m, out d);



      // The translation is subtracted first and the inverse is applied afterwards.
      m = InvertMatrix3(m); //역행렬 호출하기.

      Vector3 p = this - d;

      rv.X = m[0, 0] * p.X + m[1, 0] * p.Y + m[2, 0] * p.Z;

      rv.Y = m[0, 1] * p.X + m[1, 1] * p.Y + m[2, 1] * p.Z;

      rv.Z = m[0, 2] * p.X + m[1, 2] * p.Y + m[2, 2] * p.Z;



      return rv;



    }

    /// <summary>
    /// The determinant is expanded by Sarrus' rule, and m is filled with the cofactor matrix
    /// divided by it, which is the transpose of the inverse.
    /// </summary>
    internal double[,] InvertMatrix3(double[,] r) {

      double[,] m = new double[3, 3];



      double det = 0;

      det += r[0, 0] * r[1, 1] * r[2, 2];

      det += r[1, 0] * r[2, 1] * r[0, 2];

      det += r[2, 0] * r[0, 1] * r[1, 2];



      det -= r[0, 0] * r[2, 1] * r[1, 2];

      det -= r[1, 0] * r[0, 1] * r[2, 2];

      det -= r[2, 0] * r[1, 1] * r[0, 2];



      // When |det| is under 0.001, the input array itself is returned unchanged, not a copy or an
      // inverse.
      if (Math.Abs(det) < 0.001) {
        m = r;

        return m;
      }



      m[0, 0] = r[1, 1] * r[2, 2] - r[1, 2] * r[2, 1];

      m[1, 0] = -(r[0, 1] * r[2, 2] - r[0, 2] * r[2, 1]);

      m[2, 0] = r[0, 1] * r[1, 2] - r[0, 2] * r[1, 1];

      m[0, 1] = -(r[1, 0] * r[2, 2] - r[1, 2] * r[2, 0]);

      m[1, 1] = r[0, 0] * r[2, 2] - r[0, 2] * r[2, 0];

      m[2, 1] = -(r[0, 0] * r[1, 2] - r[0, 2] * r[1, 0]);

      m[0, 2] = r[1, 0] * r[2, 1] - r[1, 1] * r[2, 0];

      m[1, 2] = -(r[0, 0] * r[2, 1] - r[0, 1] * r[2, 0]);

      m[2, 2] = r[0, 0] * r[1, 1] - r[0, 1] * r[1, 0];



      for (int i = 0; i < 3; i++)
        for (int j = 0; j < 3; j++)
          m[i, j] /= det;



      return m;

    }

    /// <summary>
    /// Only a 4x3 array is used: rows 0..2 hold the 3x3 block, stored transposed into m, and row 3
    /// holds the translation. Any other shape gives the identity and a zero translation, so the
    /// transforms return the point with no change.
    /// </summary>
    private static void SplitMatrix(double[,] r, out double[,] m, out Vector3 d) {
      m = new double[3, 3];

      d = new Vector3(0, 0, 0);


      if (r.GetLength(0) == 4 && r.GetLength(1) == 3) {

        for (int i = 0; i < 3; i++)
          for (int j = 0; j < 3; j++)
            m[i, j] = r[j, i];

        //translation

        d = new Vector3(r[3, 0], r[3, 1], r[3, 2]);

        return;

      }



      for (int i = 0; i < 3; i++)
        for (int j = 0; j < 3; j++)
          m[i, j] = (i == j) ? 1 : 0;



      d = new Vector3(0, 0, 0);
    }

    /// <summary>
    /// Index 0, 1 or 2 selects X, Y or Z; any other index returns 0.
    /// </summary>
    internal double GetComponent(int i) {
      switch (i) {
        case 0:
          return X;

        case 1:
          return Y;

        case 2:
          return Z;

        default:
          break;
      }



      return 0;
    }

    internal static void DrawLine(Graphics g, Pen pen, Vector3 a, Vector3 b) {
      g.DrawLine(pen, (float)a.X, (float)a.Y, (float)b.X, (float)b.Y);
    }

    /// <summary>
    /// Centres a circle of diameter nWidth on the point's X and Y.
    /// </summary>
    internal static void FillDot(Graphics g, Color color, Vector3 point, float nWidth) {
      SolidBrush br = new SolidBrush(color);



      g.FillEllipse(br, (float)(point.X - nWidth / 2), (float)(point.Y - nWidth / 2), nWidth, nWidth);
    }

    /// <summary>
    /// Works in 2D only. It returns -1 for parallel or collinear lines, 0 when the crossing lies on
    /// both segments, 2 when only on the first, 3 when only on the second and 1 when on neither; pt
    /// always gets Z 0.
    /// </summary>
    internal static int IntersectSegments(Vector3 _p1, Vector3 _p2, Vector3 _p3, Vector3 _p4, out Vector3 pt) {
      pt = new Vector3(0, 0, 0);



      int nRtn = 0;

      double minX1 = _p1.X;

      double minY1 = _p1.Y;



      double maxX1 = _p2.X;

      double maxY1 = _p2.Y;



      double minX2 = _p3.X;

      double minY2 = _p3.Y;



      double maxX2 = _p4.X;

      double maxY2 = _p4.Y;



      double tempX = 0;

      double tempY = 0;



      // Each segment's endpoints are ordered by X; "min" and "max" refer to X order only, and Y
      // travels with its endpoint.
      if (minX1 > maxX1) {
        tempX = minX1;

        minX1 = maxX1;

        maxX1 = tempX;

        tempY = minY1;

        minY1 = maxY1;

        maxY1 = tempY;
      }

      if (minX2 > maxX2) {
        tempX = minX2;

        minX2 = maxX2;

        maxX2 = tempX;

        tempY = minY2;

        minY2 = maxY2;

        maxY2 = tempY;
      }



      // Each line is written as A·x + B·y + C = 0, whose 2x2 coefficient determinant is zero for
      // parallel lines.
      double mA = maxY1 - minY1;

      double mB = -(maxX1 - minX1);

      double mC = minY1 * (maxX1 - minX1) - minX1 * (maxY1 - minY1);



      double mD = maxY2 - minY2;

      double mE = -(maxX2 - minX2);

      double mF = minY2 * (maxX2 - minX2) - minX2 * (maxY2 - minY2);



      double mDet = mA * mE - mD * mB;



      if (Math.Abs(mDet) <= 0.000001) {
        // For parallel lines pt is set to the first segment's lower-X endpoint.
        nRtn = -1;

        tempX = minX1;

        tempY = minY1;
      }



      else {
        short firstLine = 0;

        short secondLine = 0;



        // By Cramer's rule: for (0,0)-(2,2) and (0,2)-(2,0), A=2, B=-2, C=0, D=-2, E=-2, F=4,
        // det=-8, so x = -8/-8 = 1 and y = 1.
        tempX = (mB * mF - mE * mC) / mDet;

        tempY = (mD * mC - mA * mF) / mDet;



        mA = Math.Sqrt((minX1 - tempX) * (minX1 - tempX) + (minY1 - tempY) * (minY1 - tempY));

        mB = Math.Sqrt((maxX1 - tempX) * (maxX1 - tempX) + (maxY1 - tempY) * (maxY1 - tempY));

        mC = Math.Sqrt((maxX1 - minX1) * (maxX1 - minX1) + (maxY1 - minY1) * (maxY1 - minY1));



        // The point lies on the segment when its distances to both ends add up to the segment
        // length within 1e-6.
        if ((Math.Abs(mC - (mA + mB)) <= 0.000001)) {
          firstLine = 1;
        }



        mD = Math.Sqrt((minX2 - tempX) * (minX2 - tempX) + (minY2 - tempY) * (minY2 - tempY));

        mE = Math.Sqrt((maxX2 - tempX) * (maxX2 - tempX) + (maxY2 - tempY) * (maxY2 - tempY));

        mF = Math.Sqrt((maxX2 - minX2) * (maxX2 - minX2) + (maxY2 - minY2) * (maxY2 - minY2));

        if (Math.Abs(mF - (mD + mE)) <= 0.000001) {
          secondLine = 1;
        }



        if (firstLine == 1 && secondLine == 1)             //교차점이 두 객체의 라인 상에 모두 있음.

        {
          nRtn = 0;
        }

        else if (firstLine == 1)                         //첫 번째 라인상에만 교차점이 있음

        {
          nRtn = 2;
        }

        else if (secondLine == 1)                        //두 번째 라인상에만 교차점이 있음

        {
          nRtn = 3;
        }

        else                                             //라인상에 교차점이 없음

        {
          nRtn = 1;
        }

      }

      pt = new Vector3(tempX, tempY);



      return nRtn;
    }

    /// <summary>
    /// Clones are swapped in, so both variables end up holding new instances, not the original
    /// objects.
    /// </summary>
    internal static void Swap(ref Vector3 a, ref Vector3 b) {
      Vector3 temp = b.Clone();

      b = a.Clone();

      a = temp.Clone();
    }

    /// <summary>
    /// Writes X, Y, Z as three doubles; the BinaryReader constructor reads them back in the same
    /// order.
    /// </summary>
    internal void WriteTo(BinaryWriter bw) {
      bw.Write(X);

      bw.Write(Y);

      bw.Write(Z);
    }

    internal Vector3(System.IO.BinaryReader sr) {
      X = sr.ReadDouble();

      Y = sr.ReadDouble();

      Z = sr.ReadDouble();

    }

    internal Vector3 ToPlanar()    //z를 0으로 한 새 객체를 생성할 때.
      => new Vector3(X, Y, 0);

    internal static string FormatNumber(double d) {
      // Formats with the format string from StringTable, then parses and prints it again, so the
      // output uses the default numeric text rather than the fixed pattern.
      return double.Parse(d.ToString(BeamExport.StringTable.Fragment315())).ToString();
    }
  }
}
