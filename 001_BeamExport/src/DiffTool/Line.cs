/*
 * Holds a segment with a beam category and tests whether endpoints coincide. IsSame matches both
 * ends in order, or also reversed when ContainRevers is true. ContainsSamePoint matches when any
 * one endpoint is shared. A distance counts as zero after RoundDistance.
 */
using System;
using DiffCommon;

namespace DiffTool
{
	public class Line
	{
		private const int Precision = 7;
		public Vector3 Start;
		public Vector3 End;
		public double Degree;
		public Data.BEAMCATEGORY BeamCategory;
		public Line(Vector3 _Start, Vector3 _End, Data.BEAMCATEGORY _BeamCategory)
		{
			this.Start = _Start;
			this.End = _End;
			this.BeamCategory = _BeamCategory;
		}
		public bool IsSame(Line _line, bool ContainRevers)
		{
			if (System.Math.Abs(this.RoundDistance(this.Start.DistanceTo(_line.Start))) == 0.0 && System.Math.Abs(this.RoundDistance(this.End.DistanceTo(_line.End))) == 0.0)
			{
				return true;
			}
			if (ContainRevers)
			{
				if (System.Math.Abs(this.RoundDistance(this.Start.DistanceTo(_line.End))) == 0.0 && System.Math.Abs(this.RoundDistance(this.End.DistanceTo(_line.Start))) == 0.0)
				{
					return true;
				}
				return false;
			}
			return false;
		}
		public bool ContainsSamePoint(Line _line)
		{
			if (System.Math.Abs(this.RoundDistance(this.Start.DistanceTo(_line.Start))) == 0.0)
			{
				return true;
			}
			if (System.Math.Abs(this.RoundDistance(this.Start.DistanceTo(_line.End))) == 0.0)
			{
				return true;
			}
			if (System.Math.Abs(this.RoundDistance(this.End.DistanceTo(_line.Start))) == 0.0)
			{
				return true;
			}
			if (System.Math.Abs(this.RoundDistance(this.End.DistanceTo(_line.End))) == 0.0)
			{
				return true;
			}
			return false;
		}
		/// <summary>
		/// Rounds to 9 places and then to 7, both away from zero. For example, 0.00000004999
		/// becomes 0.000000050 and then 0.0000001, so those points are not treated as coincident.
		/// </summary>
		private double RoundDistance(double distance)
		{
			distance = System.Math.Round(distance, 9, MidpointRounding.AwayFromZero);
			distance = System.Math.Round(distance, Precision, MidpointRounding.AwayFromZero);
			return distance;
		}
	}
}
