/*
 * Turns an edge expression such as "-BF3.bevelDepthA" into a face type, an edge index, a negation
 * flag and a component type, then binds these to one edge of a concrete cope so that a named cope
 * variable can be written into or read out of the cope geometry. The order of use is fixed. The
 * constructor parses and throws on a bad expression. MapToCope binds to a CopeParameters and its
 * profile edge. Only after that may SetComponentValue, GetComponentValue or FindAssociatedEdge be
 * called, because they read the fields MapToCope fills. For the line X and Y components, Set and
 * Get apply the sign flag and the right-side mirroring as self-cancelling flips, so a value
 * written and then read comes back unchanged.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;
using TALLENEX.Shared.Geometry;

namespace TALLENEX.Applications.Cam
{
    public class CopeEdgeComponent
    {
        // Edges in different cope patterns can share the same set of stringed name codes
        //
        // The nomenclature is:
        //  <x> ::= 'FlangeCode' where FlangeCode is one of the codes for flanges: 
        //           BF the Bottom flange, TF the top flange, WF the Web front flange and WR the Web rear flange
        //  <N> ::= a number
        //   <D> ::=     '.' followed by code, denoting a component of a line or arc, for example :
        //           D.angle 
        //           result of :
        //               - LineEdgeParameters.AngleDegrees
        //               - CopeEdgeComponent with:
        //                       <D> is "angle"
        //                       ComponentType is CopeEdgeComponent.Component.LineAngle

        public enum Component
        {
            Unknown,
            LineAngle,      // D "angle" -- maps onto an LineEdgeParameters.AngleDegrees
            LineXVector,    // D "x"
            LineYVector,    // D "y"
            ArcRadius,      // D "radius"
            ArcAngleStart,  // D "arcAngleS"
            ArcAngleEnd,    // D "arcAngleE"
            BevelAngleA,    // D "bevelAngleA"
            BevelDepthA,    // D "bevelDepthA"
            BevelAngleB,    // D "bevelAngleB"
            BevelDepthB,    // D "bevelDepthB"
            MidOrigin,      // D "midOrigin"
            /// <summary>
            /// The Bounds_ members have lookup codes but no case in SetComponentValue or
            /// GetComponentValue, so both methods throw for them.
            /// </summary>
            Bounds_Edge,
            Bounds_StartX,
            Bounds_StartY,
            Bounds_EndX,
            Bounds_EndY,
            Bounds_ArcCentreX,
            Bounds_ArcCentreY,
            Bounds_SideOrigin,
        }

        /// <summary>
        /// Maps each code after the '.' to a component. ParseExpression walks this table with a
        /// case-insensitive compare rather than indexing it, so "BoundsSideOrigin" and "ANGLE"
        /// match as readily as the lower-case keys.
        /// </summary>
        private static Dictionary<string, Component> mComponentNameLookup;
        static CopeEdgeComponent()
        {
            mComponentNameLookup = new Dictionary<string, Component>();
            
            mComponentNameLookup.Add("angle", Component.LineAngle);
            mComponentNameLookup.Add("x", Component.LineXVector);
            mComponentNameLookup.Add("y", Component.LineYVector);
            mComponentNameLookup.Add("radius", Component.ArcRadius);
            mComponentNameLookup.Add("arcAngleS", Component.ArcAngleStart);
            mComponentNameLookup.Add("arcAngleE", Component.ArcAngleEnd);
            mComponentNameLookup.Add("bevelAngleA", Component.BevelAngleA);
            mComponentNameLookup.Add("bevelDepthA", Component.BevelDepthA);
            mComponentNameLookup.Add("bevelAngleB", Component.BevelAngleB);
            mComponentNameLookup.Add("bevelDepthB", Component.BevelDepthB);
            mComponentNameLookup.Add("midOrigin", Component.MidOrigin);
            mComponentNameLookup.Add("boundsEdge", Component.Bounds_Edge);
            mComponentNameLookup.Add("boundsEdgeStartX", Component.Bounds_StartX);
            mComponentNameLookup.Add("boundsEdgeStartY", Component.Bounds_StartY);
            mComponentNameLookup.Add("boundsEdgeEndX",   Component.Bounds_EndX);
            mComponentNameLookup.Add("boundsEdgeEndY",   Component.Bounds_EndY);
            mComponentNameLookup.Add("boundsArcCentreX", Component.Bounds_ArcCentreX);
            mComponentNameLookup.Add("boundsArcCentreY", Component.Bounds_ArcCentreY);
            mComponentNameLookup.Add("BoundsSideOrigin", Component.Bounds_SideOrigin);
        }
        
        // Constructor for a variable component based on an edge does not map it onto a specific 
        // cope or profile or edge until MapToCope is called
        //
        public CopeEdgeComponent(string name, string expression, CopePattern pattern)
        {
            // Parsing happens at once and throws on any malformed expression, so a constructed
            // instance always holds a parsed face, edge index and span. No cope is bound until
            // MapToCope is called.
            ParseExpression(name, expression, pattern);
        }

        private string mName = "";
        /// <summary>
        /// Stays -1 until ParseExpression reads the digits. It is the position within the profile's
        /// EdgeParameters and, after offsetting, within the cope's face edge list.
        /// </summary>
        private int mEdgeIndex = -1;
        
        /// <summary>
        /// True only after ParseExpression succeeds; MapToCope refuses to bind without it.
        /// </summary>
        private bool mGotMapping = false;
        /// <summary>
        /// Set only by a leading '-'; a leading '+' or no sign leaves it false. When it is true,
        /// Set and Get both flip the sign of the value.
        /// </summary>
        private bool mNegateValue = false;

        private FaceType mFaceType = FaceType.Unknown;

        // These four values should all be set by MapToCope
        private Cope                    mCope = null;
        /// <summary>
        /// Taken during parsing from the pattern's profile for this face. It selects the profile in
        /// MapToCope and decides from which end FindAssociatedEdge counts edges.
        /// </summary>
        private CopeSpan                mSpan = CopeSpan.Unknown;
        private CopeParameters          mCopeParameters = null;
        private CopeSide                mCopeSide = CopeSide.Unknown;
        private ProfileParameters       mProfileParameters = null;
            
        // This is assigned by MapToCope ...
        // 
        private EdgeParameters          mEdgeParameters = null;
        /// <summary>
        /// Stays Unknown until a '.' code matches in ParseExpression; it selects the branch in
        /// SetComponentValue and GetComponentValue.
        /// </summary>
        private CopeEdgeComponent.Component mComponentType = Component.Unknown;
        
        public string Name { get { return mName; } }
        public FaceType FaceType { get { return mFaceType; } }
        public Component ComponentType { get { return mComponentType; } }
        public CopeParameters CopeParameters { get { return mCopeParameters; } }
        public EdgeParameters EdgeParameters { get { return mEdgeParameters; } }

        /// <summary>
        /// Finds the Edge2D in the bound cope that this component refers to, optionally on the face
        /// opposite this one. Returns null when the cope has no edge list for that face and side.
        /// MapToCope must run first, since mCope starts null.
        /// </summary>
        public Geometry.Edge2D FindAssociatedEdge(bool onOppositeFace)
        {
            Geometry.Edge2D associatedEdge = null;

            FaceType faceType = mFaceType;
            // Web faces swap front and rear. Every other face type, Unknown included, becomes
            // TopFlange if it was BotFlange and BotFlange otherwise.
            if (onOppositeFace)
            {
                // Transpose onto opposite face
                if ((faceType == FaceType.WebFront) || (faceType == FaceType.WebRear))
                {
                    faceType = (faceType == FaceType.WebFront) ? FaceType.WebRear : FaceType.WebFront;
                }
                else
                {                    
                    faceType = (faceType == FaceType.BotFlange) ? FaceType.TopFlange : FaceType.BotFlange;
                }
            }

            var edges = mCope.EdgesForFace(faceType, mCopeSide);
            if (edges != null)
            {
                int edgeIndex = mEdgeIndex;

                // For left and right copes the face list may hold edges beyond this profile's, so
                // the index is sometimes counted from the end. With 8 edges in the list, 3 in the
                // profile and mEdgeIndex 1, the edge used is 8 - 3 + 1 = 6.
                if (Cope.LeftRightSides.Contains(mCopeSide))
                {
                    if (onOppositeFace)
                    {
                        // On the opposite face the test is reversed: a bottom-span profile keeps
                        // its plain index there, and any other span is counted from the end.
                        if (mSpan != CopeSpan.Bot)
                        {
                            edgeIndex = edges.Count - mProfileParameters.EdgeParameters.Count + mEdgeIndex;
                        }
                    }
                    else if (mSpan == CopeSpan.Bot)
                    {
                        edgeIndex = edges.Count - mProfileParameters.EdgeParameters.Count + mEdgeIndex;
                    }
                }
                else
                {
                    // Mid copes place their edges after a start index that the cope parameters
                    // supply for this face. When none is found, the plain index is used.
                    int startIndex;
                    if (mCopeParameters.GetStartingEdgeIndexForMidCope(faceType, out startIndex))
                    {
                        edgeIndex += startIndex;
                    }
                }
                associatedEdge = edges[edgeIndex];
            }

            return associatedEdge;
        }

        
        // Function to convert edge expr into code components -- but does not MapToCope it
        private bool ParseExpression(string name, string edgeExpression, CopePattern pattern)
        {            
            // State is reset first, so a failed parse leaves mGotMapping false and triggers the
            // throw below.
            mGotMapping = false;
            mComponentType = Component.Unknown;
            mName = name;
            
            // We need a minimum of 3 Chars to parse the expression successfully
            if (edgeExpression.Length > 2)          
            {
                // The grammar is read left to right: an optional sign, a two-character face code,
                // a decimal edge index, then optionally '.' and a component code. pos tracks the
                // next unread character.
                int pos = 0;

                // D Negate? /(\+|-)?/
                bool isPositive = (edgeExpression[pos] == '+');
                bool isNegative = (edgeExpression[pos] == '-');
                if (isPositive || isNegative)
                {
                    mNegateValue = isNegative;
                    pos++;
                }

                // D Extract Face (Flange or Web) position, uses the preceding two chars, TF, WF, WR and BF
                string faceTypeString = edgeExpression.Substring(pos, 2);
                // A code that maps to FaceType.Unknown marks the expression invalid.
                mFaceType = CopeLibrary.FaceCodeToFaceType[faceTypeString];
                bool valid = (mFaceType != FaceType.Unknown); 
                pos += 2;
                
                // C Extract edge number
                string edgeIndStr = "";
                // Collects only consecutive digits, so "TF12.x" yields index 12 and stops at the
                // '.'.
                for (; pos < edgeExpression.Length && Char.IsDigit(edgeExpression[pos]); ++pos)
                {
                    edgeIndStr += edgeExpression[pos];
                }
                // No digits, or a digit run too long for Int32, leaves gotIndex false.
                bool gotIndex = edgeIndStr.Length > 0;
                if (gotIndex)
                {
                    gotIndex &= Int32.TryParse(edgeIndStr, out mEdgeIndex);
                }
                
                //D Get the code name
                bool gotComponentType = true;
                // When nothing follows the index, the expression is still accepted with
                // ComponentType left Unknown. SetComponentValue and GetComponentValue then reject
                // it by throwing.
                if (pos < edgeExpression.Length)
                {
                    // A character other than '.' after the digits fails the expression.
                    if (edgeExpression[pos++] == '.') // skip the '.'
                    {
                        gotComponentType = false;  // We need to get a code 
                        
                        // The whole remainder must equal a key, ignoring case. A trailing '.'
                        // leaves an empty code, which matches nothing.
                        string codeName = edgeExpression.Substring(pos, edgeExpression.Length - pos);
                        foreach (var codeItem in mComponentNameLookup)
                        {
                            if (string.Compare(codeItem.Key, codeName, StringComparison.OrdinalIgnoreCase) == 0)
                            {
                                // found!
                                pos += codeItem.Key.Length;
                                mComponentType = codeItem.Value;
                                gotComponentType = true;
                                break;
                            }
                        }
                    }
                    else
                    {
                        gotComponentType = false;
                    }
                }
                
                
                // Every character must have been consumed. For "-BF3.bevelDepthA" the sign moves
                // pos to 1, the face code to 3, the digit to 4, the '.' to 5 and the 11-character
                // code to 16, which is the full length.
                bool allValid = (pos == edgeExpression.Length);
                allValid &= valid && gotIndex && gotComponentType;
                
                // Now, determine all components ...

                // Get CopeSpan and ensure the pattern has the face type
                if (allValid)
                {
                    // A well-formed expression still fails if the pattern has no profile on that
                    // face. The span is taken from that profile.
                    allValid = pattern.ProfilePatterns.ContainsKey(mFaceType);
                    if (allValid)
                    {
                        mSpan = pattern.ProfilePatterns[mFaceType].Span;
                    }
                }
                mGotMapping = allValid;
            }

            // Throw an exception here, failing to parse a CopeEdgeComponent is a serious program fault.
            if (!mGotMapping)
            {
               // Also reached when the expression has two or fewer characters, since mGotMapping
               // was reset to false.
               throw new Exception("CopeEdgeComponent::ParseExpression Failed - " + name + "=" + edgeExpression);
            }

            return mGotMapping;
        }

        /// <summary>
        /// Binds the parsed component to one cope. It records the cope, side and parameters, looks
        /// up the profile for this face, side and span, and takes that profile's edge at
        /// mEdgeIndex. It throws rather than returning false on a null argument, a missing profile
        /// or an index past the profile's edges.
        /// </summary>
        public bool MapToCope(CopeParameters copeParameters)
        {
            bool gotMapping = false;
            
            // Try map the expression to an actual edge within the cope
            if (mGotMapping && (copeParameters != null))
            {
                // These fields are assigned before the profile lookup, so a call that throws still
                // leaves them pointing at the new cope.
                mCope = copeParameters.Cope;
                mCopeSide = copeParameters.CopeSide;
                mCopeParameters = copeParameters;

                // Try and get the edge and store it
                mProfileParameters = copeParameters.GetProfileParametersFor(mFaceType, mCopeSide, mSpan);
                if (mProfileParameters != null)
                {
                    // mEdgeIndex comes from digits alone and is never negative after a successful
                    // parse, so only the upper bound needs checking.
                    if (mProfileParameters.EdgeParameters != null
                        && mProfileParameters.EdgeParameters.Count > mEdgeIndex)
                    {
                        mEdgeParameters = mProfileParameters.EdgeParameters[mEdgeIndex];
                        gotMapping = true;
                    }
                }
            }

            if (!gotMapping)
            {
                throw new Exception("CopeEdgeComponent::MapToCope: Failed");
            }
            return gotMapping;
        }
       
        /// <summary>
        /// Writes value into the bound edge or cope parameter that ComponentType selects; MapToCope
        /// must have run first. Throws when the edge kind does not fit the component, and returns
        /// true otherwise.
        /// </summary>
        public bool SetComponentValue(double value)
        {
            bool result = true;
            // The expression's sign is applied before any per-component handling, so a '-'
            // component stores the opposite of what the caller passes.
            if (mNegateValue)
            {
                value = -value;
            }
            switch (mComponentType)
            {
                case Component.LineAngle:
                {
                    if (mEdgeParameters is LineEdgeParameters)
                    {
                        LineEdgeParameters lineEdge = mEdgeParameters as LineEdgeParameters;
                        
                        // Preserve the length of the Y Vector    
                        var lineLenY = lineEdge.VectorY;
                        // The angle, in degrees, sets X from the existing Y. With VectorY 10 and
                        // 45 degrees, tan is about 1 and the vector becomes about (10, 10).
                        var tan = System.Math.Tan(value * System.Math.PI / 180.0);
                        lineEdge.Vector = new Vector2(lineLenY * tan, lineLenY);
                    }
                    else
                    {
                        throw new System.Exception("CopeEdgeComponent::SetComponentValue - Angle passed and edge is not a line");
                    }
                }
                break;

                case Component.LineXVector:
                case Component.LineYVector:
                {
                    if (mEdgeParameters is LineEdgeParameters)
                    {
                        LineEdgeParameters lineEdge = mEdgeParameters as LineEdgeParameters;

                        if (mComponentType == Component.LineXVector)
                        {
                            // On the right side X is stored mirrored, so 5 is written as -5;
                            // GetComponentValue undoes the same flip.
                            lineEdge.VectorX = (mCopeSide == CopeSide.Right) ? -value : value;
                        }
                        if (mComponentType == Component.LineYVector)
                        {
                            lineEdge.VectorY = value;
                        }
                    }
                    else
                    {
                        throw new System.Exception("CopeEdgeComponent::SetComponentValue - Axis passed and edge is not a line");
                    }
                }
                break;

                case Component.ArcRadius:
                {
                    if (mEdgeParameters is ArcEdgeParameters)
                    {
                        ArcEdgeParameters arcEdge = mEdgeParameters as ArcEdgeParameters;
                        arcEdge.Radius = value;
                    }
                    else
                    {
                        throw new System.Exception("CopeEdgeComponent::SetComponentValue - Radius passed and edge is not an arc");
                    }
                }
                break;

                case Component.ArcAngleStart:
                {
                    if (mEdgeParameters is ArcEdgeParameters)
                    {
                        ArcEdgeParameters arcEdge = mEdgeParameters as ArcEdgeParameters;
                        arcEdge.StartAngle = value;
                    }
                    else
                    {
                        throw new System.Exception("CopeEdgeComponent::SetComponentValue - ArcAngleS passed and edge is not an arc");
                    }
                }
                break;

                case Component.ArcAngleEnd:
                {
                    if (mEdgeParameters is ArcEdgeParameters)
                    {
                        ArcEdgeParameters arcEdge = mEdgeParameters as ArcEdgeParameters;
                        arcEdge.EndAngle = value;
                    }
                    else
	                {
                        throw new System.Exception("CopeEdgeComponent::SetComponentValue - ArcAngleE passed and edge is not an arc");
	                }
                }
                break;

                case Component.BevelAngleA:
                {
                    // Bevel components have no edge-kind check and apply to any EdgeParameters.
                    mEdgeParameters.FirstBevel.AngleDegrees = value;
                }
                break;

                case Component.BevelDepthA:
                {
                    mEdgeParameters.FirstBevel.Depth = value;
                }
                break;
                
                case Component.BevelAngleB:
                {
                    mEdgeParameters.SecondBevel.AngleDegrees = value;
                }
                break;

                case Component.BevelDepthB:
                {
                    mEdgeParameters.SecondBevel.Depth = value;
                }
                break;

                case Component.MidOrigin:
                {
                    // MidOrigin changes the mid placement of the cope parameters rather than the
                    // edge itself.
                    mCopeParameters.SetMidPlacement(value,true);
                }
                break;
   
                // Unknown and every Bounds_ component land here and throw, so the method never
                // returns false.
                default:
                {
                    result = false;
                    throw new System.Exception("CopeEdgeComponent::SetComponentValue - unknown type");
                }
            }

            return result;
        }

        /// <summary>
        /// Reads the current value back from the bound edge or cope parameters, in the reverse
        /// order of SetComponentValue. value holds 0 only until a case assigns it, and unsupported
        /// combinations throw.
        /// </summary>
        public bool GetComponentValue(out double value)
        {
            bool result = true;
            value = 0;
            switch (mComponentType)
            {
                case Component.LineAngle:
                {
                    if (mEdgeParameters is LineEdgeParameters)
                    {
                        LineEdgeParameters lineEdge = mEdgeParameters as LineEdgeParameters;
                        // The angle comes straight from AngleDegrees, which SetComponentValue does
                        // not write directly but changes through Vector.
                        value = lineEdge.AngleDegrees;
                    }
                    else
                    {
                        throw new System.Exception("CopeEdgeComponent::GetComponentValue - Angle passed and edge is not a line");
                    }
                }
                break;

                case Component.LineXVector:
                case Component.LineYVector:
                {
                    if (mEdgeParameters is LineEdgeParameters)
                    {
                        LineEdgeParameters lineEdge = mEdgeParameters as LineEdgeParameters;

                        if (mComponentType == Component.LineXVector)
                        {
                            value = lineEdge.VectorX;
                            // Right-side X is flipped back here, before the sign flag below is
                            // applied.
                            value = (mCopeSide == CopeSide.Right) ? -value : value;
                        }
                        else if (mComponentType == Component.LineYVector)
                        {
                            value = lineEdge.VectorY;
                        }
                    }
                    else
                    {
                        throw new System.Exception("CopeEdgeComponent::GetComponentValue - Axis passed and edge is not a line");
                    }
                }
                break;

                case Component.ArcRadius:
                {
                    if (mEdgeParameters is ArcEdgeParameters)
                    {
                        ArcEdgeParameters arcEdge = mEdgeParameters as ArcEdgeParameters;
                        value = arcEdge.Radius;
                    }
                    else
                    {
                        throw new System.Exception("CopeEdgeComponent::GetComponentValue - Radius passed and edge is not a arc");
                    }
                }
                break;

                case Component.ArcAngleStart:
                {
                    if (mEdgeParameters is ArcEdgeParameters)
                    {
                        ArcEdgeParameters arcEdge = mEdgeParameters as ArcEdgeParameters;
                        value = arcEdge.StartAngle;
                    }
                    else
                    {
                        throw new System.Exception("CopeEdgeComponent::GetComponentValue - ArcAngleS passed and edge is not a arc");
                    }
                }
                break;

                case Component.ArcAngleEnd:
                {
                    if (mEdgeParameters is ArcEdgeParameters)
                    {
                        ArcEdgeParameters arcEdge = mEdgeParameters as ArcEdgeParameters;
                        value = arcEdge.EndAngle;
                    }
                    else
                    {
                        throw new System.Exception("CopeEdgeComponent::GetComponentValue - ArcAngleE passed and edge is not a arc");
                    }
                }
                break;

                case Component.BevelAngleA:
                {
                    value = mEdgeParameters.FirstBevel.AngleDegrees;
                }
                break;

                case Component.BevelDepthA:
                {
                    value = mEdgeParameters.FirstBevel.Depth;
                }
                break;
                
                case Component.BevelAngleB:
                {
                    value = mEdgeParameters.SecondBevel.AngleDegrees;
                }
                break;

                case Component.BevelDepthB:
                {
                    value = mEdgeParameters.SecondBevel.Depth;
                }
                break;

                case Component.MidOrigin:
                {
                    // Only the X coordinate of MidOrigin is reported.
                    value = mCopeParameters.MidOrigin.X;
                }
                break;

                default:
                {
                    result = false;
                    throw new System.Exception("CopeEdgeComponent::GetComponentValue - unknown type");
                }
            }

            // Negating last mirrors SetComponentValue, which negates first.
            if (mNegateValue)
            {
                value = -value;
            }
            return result;
        }
    }
}
