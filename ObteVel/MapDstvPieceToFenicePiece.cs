/*
 * Converts one DSTV piece into an AlsavanPiece by filling header, profile, hole, material, mark
 * and scribe data in turn from the data passed in. Holes and scribe points share one coordinate
 * mapping. X is shifted back by an origin offset computed from the profile height and web mitres.
 * Y is measured from the opposite edge on web faces of channels, beams and I-beams. Tool sets are
 * chosen per Alsavan face A to D from the machine parameters.
 */
using System;
using System.Collections.Generic;
using AC.DSTV;
using AC.StruCam;
using DstvUtility = AC.DSTV.DstvUtility;
using ObteVel.CoordinateSystem;
using ObteVel.EntityClasses;
using ObteVel.Enums;
using ObteVel.Interfaces;
using ObteVel.Scribing;
using ObteVel.Tools;

namespace ObteVel
{
	/// <summary>
	/// Maps one detailing piece to a machine piece; create one instance per piece, since Map fills
	/// a fresh AlsavanPiece from the data passed in.
	/// </summary>
	public class MapDstvPieceToFenicePiece
	{
		#region Constructor and Properties
		private readonly DstvData _data;
		private readonly IMachineParameters _machineParameters;
		private readonly string _contract;
		private readonly string _mark;
		private IAlsavanCoordinateSystem feniceCoordinateSystem;
		private readonly TrimScribes trimScribes;

		/// <summary>
		/// Zero tolerance for mark-point radii in DoesContourOnlyContainPoints.
		/// </summary>
		private double TOLD3 = 0.001;

		public MapDstvPieceToFenicePiece(DstvData data, string contract, string mark, IMachineParameters machineParameters)
		{
			_data = data;
			_machineParameters = machineParameters;
			_contract = contract;
			_mark = mark;

			trimScribes = new TrimScribes();
			
		}
		#endregion

		public AlsavanPiece Map()
		{
			var piece = new AlsavanPiece();
			feniceCoordinateSystem = FactoryShapeChoice.GetShapeObject(_data.Header);
			CreateHeaderData(_data, piece);
			CreateProfileData(_data, piece);
			CreateHoleData(_data, piece);
			CreateMaterialData(_data, piece);
			CreateMarkData(_data, piece);
			CreateScribeData(_data, piece);

			return piece;
		}

		/// <summary>
		/// Trims the mark contours with a tool width of 10 and an end tolerance of 5, then converts
		/// what survives; with no mark contours nothing is added to the piece.
		/// </summary>
		private void CreateScribeData(DstvData dstvData, AlsavanPiece piece)
		{
			var dstvHeader = dstvData.Header;
			var mitres = new Mitres(dstvHeader.WebStartMitre, dstvHeader.WebEndMitre);

			var trimmedContours = new List<DstvScribeContour>();
			if (dstvData.MarkContours.Count > 0)
			{
				trimmedContours = trimScribes.TrimScribeContours(dstvData, dstvHeader, 10, 5);
			}

			var originOffset = AlsavanPieceProperties.CalculateOriginOffset(dstvHeader.ProfileHeight, mitres);

			if (trimmedContours.Count > 0)
			{
				ConvertDstvMarkContourToFeniceContour(piece, trimmedContours, originOffset, dstvHeader);
			}
		}

		/// <summary>
		/// Each contour yields one scribe entry. Its face code picks the tool set, and each mark
		/// point is moved by the origin offset in X and through GetHoleYValue in Y.
		/// </summary>
		private void ConvertDstvMarkContourToFeniceContour(AlsavanPiece piece, List<DstvScribeContour> trimmedContours, double originOffset, DstvHeader header)
		{
			foreach (var contour in trimmedContours)
			{
				var dstvFace = contour.Face;
				var plateHeight = GetPlateHeight(dstvFace, header);
				var faceCode = ObteVel.GetAlsavanFaceCode(header.Shape, dstvFace);
				var toolset = GetToolSet(faceCode, _machineParameters);
				var scribeData = new AlsavanScribeData
				                 	{
				                 		Face = faceCode				                 		
				                 	};
				
				// A face whose tool set has no scribing tool still gets an entry, with no tool and
				// no points.
				if (toolset.HasScribeTool)
				{
					scribeData.ScribingTool = toolset.ScribingTool;

					
					foreach (var scribePoint in contour.MarkPoint)
					{
						var X = scribePoint.X - originOffset;
						// plateHeight is the height Y is flipped against, so on a beam web of
						// height 300 a point at Y 50 becomes 250.
						var Y = GetHoleYValue(header.Shape, plateHeight, dstvFace, scribePoint.Y);

						var fenicePoints = new AlsavanScribePoints
						                   	{
						                   		X = X,
						                   		Y = Y
						                   	};
						scribeData.ScribePoints.Add(fenicePoints);
					}

				}
				piece.ScribeData.Add(scribeData);

			}

		}

		/// <summary>
		/// Maps the face letters A, B, C and D to the bottom flange, top flange, web and rear web
		/// tool sets; any other letter returns null.
		/// </summary>
		private static ToolSet GetToolSet(IMachineParameters parameters, string faceCode)
		{
			ToolSet returnToolSet = null;
			if (faceCode.Equals("A"))
			{
				returnToolSet = parameters.GetBottomFlangeToolSet();
			}
			else if (faceCode.Equals("B"))
			{
				returnToolSet = parameters.GetTopFlangeToolSet();
			}
			else if (faceCode.Equals("C"))
			{
				returnToolSet = parameters.GetWebToolSet();
			}
			else if (faceCode.Equals("D"))
			{
				returnToolSet = parameters.GetRearWebToolSet();
			}

			return returnToolSet;
		}

		/// <summary>
		/// Returns true when every mark point's radius is within 0.001 of zero, and also for a
		/// contour with no points.
		/// </summary>
		private bool DoesContourOnlyContainPoints(DstvScribeContour contour)
		{
			var containPointsOnly = true;
			foreach (var contourMarkPoint in contour.MarkPoint)
			{
				if (Math.Abs(contourMarkPoint.Radius) > TOLD3)
				{
					containPointsOnly = false;
					break;
				}
			}
			return containPointsOnly;
		}

		/// <summary>
		/// Only the first stamp becomes the piece mark; with no stamps, Mark is left as it was.
		/// </summary>
		private void CreateMarkData(DstvData dstvData, AlsavanPiece piece)
		{
			if (dstvData.StampLists.Count > 0)
			{
				var stamp = dstvData.StampLists[0];
				var mark = new FeniceMark
				           	{
				           		X = stamp.X,
				           		Mark = stamp.Text
				           	};

				piece.Mark = mark;

			}
		}

		private static void CreateMaterialData(DstvData data, AlsavanPiece piece)
		{
			piece.Material._TextParameters.Add("M", data.Header.SteelQuality);

		}


		/// <summary>
		/// Profile dimensions go under fixed codes: SA flange width, TA web thickness, SB profile
		/// height, TB flange thickness, WL weight per metre. Dictionary.Add throws if a code is
		/// already present, so a piece can take this call only once.
		/// </summary>
		private static void CreateProfileData(DstvData data, AlsavanPiece piece)
		{
			var sectionCode = ObteVel.GetSectionCode(data.Header.Shape);
			piece.Profile._TextParameters.Add("CP", sectionCode.ToString());
			var dstvHeader = data.Header;
			piece.Profile._TextParameters.Add("P", data.Header.ProfileName);
			piece.Profile._NumericParameters.Add("SA", dstvHeader.FlangeWidth);
			piece.Profile._NumericParameters.Add("TA", dstvHeader.WebThickness);
			piece.Profile._NumericParameters.Add("SB", dstvHeader.ProfileHeight);
			piece.Profile._NumericParameters.Add("TB", dstvHeader.FlangeThickness);
			piece.Profile._NumericParameters.Add("WL", dstvHeader.WeightPerMetre);
			

		}

		/// <summary>
		/// Fills the head with quantity QI, contract C, the mark under both D and N, steel M,
		/// section code CP and profile P. It also adds mitres RAI/RAF for the web and RBI/RBF for
		/// the flange.
		/// </summary>
		private void CreateHeaderData(DstvData data, AlsavanPiece piece)
		{
			DstvHeader dstv = data.Header;
			piece.Header._IntegerParameters.Add("QI", dstv.Quantity);
			piece.Header._TextParameters.Add("C", _contract);
			piece.Header._TextParameters.Add("D", _mark);
			piece.Header._TextParameters.Add("N", _mark);
			piece.Header._TextParameters.Add("M", dstv.SteelQuality);
			var sectionCode = ObteVel.GetSectionCode(data.Header.Shape);
			piece.Header._TextParameters.Add("CP", sectionCode.ToString());
			piece.Header._TextParameters.Add("P", dstv.ProfileName);

			var mitres = new Mitres(dstv.WebStartMitre, dstv.WebEndMitre);
			// LP is the length against the stationary vice, derived from the DSTV length, profile
			// height and web mitres rather than copied.
			var length = AlsavanPieceProperties.CalculateLengthOfPieceAgainstStationaryVice(dstv.Length, dstv.ProfileHeight, mitres);
			piece.Header._NumericParameters.Add("LP", length);

			piece.Header._NumericParameters.Add("RAI", dstv.WebStartMitre);
			piece.Header._NumericParameters.Add("RAF", dstv.WebEndMitre);
			piece.Header._NumericParameters.Add("RBI", dstv.FlangeStartMitre);
			piece.Header._NumericParameters.Add("RBF", dstv.FlangeEndMitre);
			
		}

		/// <summary>
		/// Only round holes are mapped. A hole is dropped when its face has no tool set, or when
		/// the set has no tool code for its diameter.
		/// </summary>
		private void CreateHoleData(DstvData data, AlsavanPiece piece)
		{
			DstvHeader header = data.Header;
			var mitres = new Mitres(header.WebStartMitre, header.WebEndMitre); 
			var xValueOffset = AlsavanPieceProperties.CalculateOriginOffset(header.ProfileHeight, mitres);
			
			foreach (DstvHole hole in data.Holes)
			{
				if (hole.TypeOfHole == DstvHole.HoleType.Round)
				{
					// This may rewrite hole.Face on the DstvHole itself, so the caller's data sees
					// the changed face after Map.
					ObtainSharableFaceIfNeeded(hole, header);

					var holeCode = ObteVel.GetAlsavanFaceCode(data.Header.Shape, hole.Face);
					var toolSet = GetToolSet(holeCode, _machineParameters);

					if (toolSet != null)
					{
						string toolCode = toolSet.GetToolCode(hole.Diameter);
						if (!string.IsNullOrEmpty(toolCode))
						{
							double plateHeight = GetPlateHeight(hole.Face, data.Header);
							var y = GetHoleYValue(data.Header.Shape, plateHeight, hole.Face, hole.Y);
							var x = hole.X - xValueOffset;

							var fHole = new FeniceHole
							            	{
							            		Face = holeCode,
							            		Tool = toolCode,
							            		X = x,
							            		Y = y,
							            		Diameter = hole.Diameter
							            	};
							piece.HoleList.Add(fHole);
						}
					}
				}
			}
		}

		/// <summary>
		/// Reassigns hole faces by shape. Channels and beams send rear-web holes to the web, UB
		/// sends web holes to the rear web, and I-beams send web holes to the rear web and
		/// top-flange holes to the bottom flange. Popmarks and the other listed shapes keep their
		/// face, and an unlisted shape throws.
		/// </summary>
		private static void ObtainSharableFaceIfNeeded(DstvHole hole, DstvHeader header)
		{
			if(hole.IsAPopMark() == false)
			{
				switch (header.Shape)
				{

					case DstvUtility.Shape.Plate:
						break;
					case DstvUtility.Shape.SAngle:
						break;
					case DstvUtility.Shape.UserDefinedProfile:
						break;
					case DstvUtility.Shape.PolyLine:
						break;
					case DstvUtility.Shape.FlatBar:
						break;
					case DstvUtility.Shape.Sigma:
					case DstvUtility.Shape.RHS:
						break;
					case DstvUtility.Shape.Channel:
					case DstvUtility.Shape.Beam:

						if (hole.Face == Face.RearWeb)
						{
							hole.Face = Face.Web;
							return;
						}

						break;
					case DstvUtility.Shape.UB:
						if (hole.Face == Face.Web)
						{
							hole.Face = Face.RearWeb;
							return;
						}

						break;
					case DstvUtility.Shape.IBeam:
						if(hole.Face == Face.Web)
						{
							hole.Face = Face.RearWeb;
							return;
						}
						if (hole.Face == Face.TopFlange)
						{
							hole.Face = Face.BottomFlange;
							return;
						}
						break;
					default:
						throw new ArgumentOutOfRangeException();
				}

			}

		}


		/// <summary>
		/// Enum form of the face-to-tool-set lookup, used for holes and scribes; a face outside A
		/// to D gives null.
		/// </summary>
		private ToolSet GetToolSet(Enums.AlsavanFace holeCode, IMachineParameters parameters)
		{
			ToolSet toolSet = null;

			switch (holeCode)
			{
				case Enums.AlsavanFace.A:
					toolSet = parameters.GetBottomFlangeToolSet();
					break;
				case Enums.AlsavanFace.B:
					toolSet = parameters.GetTopFlangeToolSet();
					break;
				case Enums.AlsavanFace.C:
					toolSet = parameters.GetWebToolSet();
					break;
				case Enums.AlsavanFace.D:
					toolSet = parameters.GetRearWebToolSet();
					break;
			}

			return toolSet;
		}
		

		/// <summary>
		/// For Channel, Beam and IBeam web or rear-web faces, Y is measured from the other edge:
		/// height 300 and Y 80 gives 220. Flanges and other shapes keep the DSTV Y.
		/// </summary>
		private double GetHoleYValue(DstvUtility.Shape code, double profileHeight, Face face, double dstvYValue)
		{
			double feniceYValue = dstvYValue;
			switch (code)
			{
				case DstvUtility.Shape.Channel:
				case DstvUtility.Shape.Beam:
				case DstvUtility.Shape.IBeam:
					if (face == Face.Web || face == Face.RearWeb)
					{
						feniceYValue = profileHeight - dstvYValue;
					}
					break;
			}

			return feniceYValue;
		}

		/// <summary>
		/// Web faces span the profile height and every other face spans the flange width; for
		/// example, a hole on a 150-wide flange uses 150.
		/// </summary>
		private double GetPlateHeight(Face face, DstvHeader dstvHeader)
		{
			double height;
			if (face == Face.Web || face == Face.RearWeb)
			{
				height = dstvHeader.ProfileHeight;
			}
			else
			{
				height = dstvHeader.FlangeWidth;
			}

			return height;
		}


	}
}
