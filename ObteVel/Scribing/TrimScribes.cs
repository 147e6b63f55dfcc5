/*
 * Clips scribe contours to limits given by the shape's coordinate system. Contours are clipped in
 * X first, lower then upper bound, and the result is clipped in Y the same way; each pass builds a
 * new list from the previous one. For every contour the bound comes from a coordinate system
 * chosen from the header. TrimDstvScribeContour.TrimScribe returns the pieces that remain, which
 * may be more or fewer than went in.
 */
using System.Collections.Generic;
using System.Linq;
using AC.DSTV;
using ObteVel.CoordinateSystem;
using ObteVel.Interfaces;

namespace ObteVel.Scribing
{
	public class TrimScribes
	{
		public TrimScribes()
		{
		}
		
		/// <summary>
		/// TOOLWIDTH is passed on as the tool diameter and ENDTOLERANCE as the edge tolerance. With
		/// the base X limits, a piece 6000 long with tolerance 5 keeps X between 5 and 5995.
		/// </summary>
		public List<DstvScribeContour> TrimScribeContours(DstvData dstvData, DstvHeader header, double TOOLWIDTH, double ENDTOLERANCE)
		{
			// ToList copies the contour list, so the trimming passes never add to or remove from
			// dstvData.MarkContours itself.
			var originalScribeContours = dstvData.MarkContours.ToList();
		
			var xTrimmedContours = TrimBoundaries(TrimDstvScribeContour.CoordinateAxis.XAxis,
				                                       header, originalScribeContours, TOOLWIDTH, ENDTOLERANCE);

			var xytrimmedContours = TrimBoundaries(TrimDstvScribeContour.CoordinateAxis.YAxis,
												   header, xTrimmedContours, TOOLWIDTH, ENDTOLERANCE);
			return xytrimmedContours;
			
		}

		/// <summary>
		/// Trims the lower bound before the upper one, each over the whole list.
		/// </summary>
		private List<DstvScribeContour> TrimBoundaries(TrimDstvScribeContour.CoordinateAxis coordinateAxis, DstvHeader header, List<DstvScribeContour> originalScribeContours, double toolDiameter, double edgeTolerance)
		{
			var contoursTrimmedLowerBoundary = TrimLowerBoundary(coordinateAxis, header, originalScribeContours, toolDiameter, edgeTolerance);
			var upperTrimmedContours = TrimUpperBoundary(coordinateAxis, header, contoursTrimmedLowerBoundary, toolDiameter, edgeTolerance);
			return upperTrimmedContours;

		}

		/// <summary>
		/// Keeps the side below the right limit in X or the top limit in Y, using LestThan.
		/// </summary>
		private static List<DstvScribeContour> TrimUpperBoundary(TrimDstvScribeContour.CoordinateAxis coordinateAxis, DstvHeader header, List<DstvScribeContour> originalScribeContours, double toolDiameter, double edgeTolerance)
		{
			
			List<DstvScribeContour> trimmedContours = new List<DstvScribeContour>();
			foreach (var contour in originalScribeContours)
			{
				// A new coordinate system is created for each contour from the same header.
				IAlsavanCoordinateSystem coordinateSystem = FactoryShapeChoice.GetShapeObject(header);
				double TRIMATTHIS; 
				if (coordinateAxis == TrimDstvScribeContour.CoordinateAxis.XAxis)
				{
					TRIMATTHIS = coordinateSystem.ScribeRightLimit(contour.Face, header.Length, toolDiameter, edgeTolerance);
				}
				else
				{
					TRIMATTHIS = coordinateSystem.ScribeTopLimit(contour.Face, toolDiameter, edgeTolerance);
				}
				var trimParams = new TrimDstvScribeContour.TrimScribeParams(TRIMATTHIS, coordinateAxis, TrimDstvScribeContour.Direction.LestThan);

				var currentTrimmedContours = TrimDstvScribeContour.TrimScribe(trimParams, contour, header.Shape);
				trimmedContours.AddRange(currentTrimmedContours);
			}

			return trimmedContours;
			
		}

		/// <summary>
		/// Keeps the side above the left limit in X or the bottom limit in Y, using GreaterThan.
		/// </summary>
		private static List<DstvScribeContour> TrimLowerBoundary(TrimDstvScribeContour.CoordinateAxis coordinateAxis, DstvHeader header, List<DstvScribeContour> originalScribeContours, double toolDiameter, double edgeTolerance)
		{
			
			List<DstvScribeContour> trimmedContours = new List<DstvScribeContour>();
			foreach (var contour in originalScribeContours)
			{
				IAlsavanCoordinateSystem coordinateSystem = FactoryShapeChoice.GetShapeObject(header);
				double TRIMATTHIS;
				if (coordinateAxis == TrimDstvScribeContour.CoordinateAxis.XAxis)
				{
					TRIMATTHIS = coordinateSystem.ScribeLeftLimit(contour.Face, toolDiameter, edgeTolerance);
				}
				else
				{
					TRIMATTHIS = coordinateSystem.ScribeBottomLimit(contour.Face, toolDiameter, edgeTolerance);
				}

				var trimParams = new TrimDstvScribeContour.TrimScribeParams(TRIMATTHIS, coordinateAxis, TrimDstvScribeContour.Direction.GreaterThan);
				
				var currentTrimmedContours = TrimDstvScribeContour.TrimScribe(trimParams, contour, header.Shape);
				trimmedContours.AddRange(currentTrimmedContours);
			}

			return trimmedContours;

		}

	
	}
}
