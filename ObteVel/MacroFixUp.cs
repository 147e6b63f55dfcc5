using System;
using System.Collections.Generic;
using System.Linq;
using ObteVel.EntityClasses;
using ObteVel.Interfaces;
using ObteVel.Tools;

namespace ObteVel
{
    /// <summary>
    /// Works out how much room to leave between neighbouring pieces on a bar from the extremity
    /// parameters of their end macros. Parameter values are compared with a tolerance of _TOLD3
    /// (0.001), so 10.0 and 10.0005 count as equal.
    /// </summary>
    internal static class MacroFixUp
    {
        #region Static fields

        /// <summary>
        /// Tolerance used when comparing macro parameter values
        /// </summary>
        private static double _TOLD3 = 0.001;

        #endregion

        /// <summary>
        /// Returns false on the first macro whose full name is not in the supported list. A bar
        /// with no pieces, or pieces with no macros, returns true.
        /// </summary>
        internal static bool CheckBarContainsOnlySupportedMacros(AlsavanData alsavanData, IMacrosSupported macrosSupported)
        {
            // Matching is exact on the full macro name, not on the prefix used for definition
            // lookups elsewhere.
            var supportedMacros = macrosSupported.GetListOfMacrosSupported();
            foreach (var piece in alsavanData.Pieces)
            {
                foreach (var macro in piece.Macros)
                {
                    if (!supportedMacros.Contains(macro._MacroName))
                    {
                        return false;
                    }
                }
            }
            return true;
        }

        /// <summary>
        /// Same check as the IMacrosSupported overload, but the list comes from the machine setup.
        /// </summary>
        internal static bool CheckBarContainsOnlySupportedMacros(AlsavanData alsavanData, IMachineSetUp machineSetup)
        {
            var supportedMacros = machineSetup.GetListOfMacrosSupported();
            foreach (var piece in alsavanData.Pieces)
            {
                foreach (var macro in piece.Macros)
                {
                    if (!supportedMacros.Contains(macro._MacroName))
                    {
                        return false;
                    }
                }
            }
            return true;
        }

        /// <summary>
        /// Only the boundary between the first two pieces is inspected: the Final-end macro of
        /// piece 0 against the Initial-end macro of piece 1. The result is always true.
        /// </summary>
        internal static bool FixUpMacrosOfSameType(AlsavanData alsavanData, List<MacroDefinition> macroDefinitions)
        {
            if (alsavanData.Pieces.Count > 1)
            {
                var firstMacro = GetRightSideMacro(alsavanData.Pieces[0]);
                var secondMacro = GetLeftSideMacro(alsavanData.Pieces[1]);
                if (firstMacro != null && secondMacro != null)
                {
                    // Both end macros must share the same prefix, since the tool type and
                    // extremity parameters are looked up by that prefix.
                    if (firstMacro.MacroPreFix.Equals(secondMacro.MacroPreFix))
                    {
                        NotchingTool firstTool = GetMacroToolType(firstMacro, macroDefinitions);
                        NotchingTool secondTool = GetMacroToolType(secondMacro, macroDefinitions);
                        if (firstTool == NotchingTool.Triangular && secondTool == NotchingTool.Triangular)
                        {
                            var extremeParametersOnFinalSideOfFirstPiece = GetExtremeParameterValues(firstMacro,
                                                                                                      macroDefinitions);
                            var extremeParametersOnInitalSideOfSecondPiece = GetExtremeParameterValues(secondMacro,
                                                                                                       macroDefinitions);
                            // Comparison goes ahead only when both macros yielded the same,
                            // non-zero, number of extremity values. This also keeps the
                            // single-list AllParametersAreTheSame from indexing an empty list.
                            if (extremeParametersOnFinalSideOfFirstPiece.Count == extremeParametersOnInitalSideOfSecondPiece.Count &&
                                extremeParametersOnInitalSideOfSecondPiece.Count > 0)
                            {
                                bool allParametersAreTheSame =
                                    AllParametersAreTheSame(extremeParametersOnInitalSideOfSecondPiece,
                                                            extremeParametersOnFinalSideOfFirstPiece);
                                if (allParametersAreTheSame)
                                {
                                    // we only need one dimension on second value because they are the same
                                    double firstMacroExtremeParameter =
                                        extremeParametersOnFinalSideOfFirstPiece.FirstOrDefault();
                                    double secondMacroExtremeParameter =
                                        extremeParametersOnInitalSideOfSecondPiece.FirstOrDefault();
                                    if (!(Math.Abs(firstMacroExtremeParameter - secondMacroExtremeParameter) < _TOLD3))
                                    {
                                        
                                    }
                                }
                            }
                        }
                    }
                }
            }
            return true;
        }

        /// <summary>
        /// Gives the gap needed between a left macro and a right macro when both resolve to
        /// triangular tools. Any other tool pair returns 0.
        /// </summary>
        internal static double CalculationOfInitialSpacingBetweenTwoMacros(AlsavanMacro leftHandSideMacro, AlsavanMacro rightHandSideMacro, List<MacroDefinition> macroDefinitions)
        {
            var initialSpace = 0.0;
            // GetMacroToolType reads MacroPreFix, so a missing side takes the tool type of the
            // side that is present.
            var firstTool = GetMacroToolType(leftHandSideMacro ?? rightHandSideMacro, macroDefinitions);
            var secondTool = GetMacroToolType(rightHandSideMacro ?? leftHandSideMacro, macroDefinitions);
            if (firstTool == NotchingTool.Triangular && secondTool == NotchingTool.Triangular)
            {
                // If one of the side is null, set the initial space to the out side extreme macro coordinate
                if (leftHandSideMacro == null || rightHandSideMacro == null)
                {
                    // With only one side present, the space is that macro's largest extremity
                    // value. When nothing matches, the value is double.MinValue, which never beats
                    // 0, so the result stays 0.
                    if (leftHandSideMacro != null)
                    {
                        double firstMacroExtremeParameter = GetLargestExtremeParameter(macroDefinitions, leftHandSideMacro);
                        if (firstMacroExtremeParameter > initialSpace)
                        {
                            initialSpace = firstMacroExtremeParameter;
                        }
                    }
                    if (rightHandSideMacro != null)
                    {
                        double secondMacroExtremeParameter = GetLargestExtremeParameter(macroDefinitions, rightHandSideMacro);
                        if (secondMacroExtremeParameter > initialSpace)
                        {
                            initialSpace = secondMacroExtremeParameter;
                        }
                    }
                }
                else
                {
                    var extremeParametersOnFinalSideOfFirstPiece = GetExtremeParameterValues(leftHandSideMacro, macroDefinitions);
                    var extremeParametersOnInitalSideOfSecondPiece = GetExtremeParameterValues(rightHandSideMacro,
                                                                                           macroDefinitions);
                    if (extremeParametersOnFinalSideOfFirstPiece.Count == extremeParametersOnInitalSideOfSecondPiece.Count && extremeParametersOnInitalSideOfSecondPiece.Count > 0)
                    {
                        bool allParametersAreTheSame = AllParametersAreTheSame(extremeParametersOnInitalSideOfSecondPiece,
                                                        extremeParametersOnFinalSideOfFirstPiece);
                        // When the values inside a macro differ, the gap is the largest value from
                        // either side. For example, {5, 8} against {6, 6} gives 8.
                        if (!allParametersAreTheSame)
                        {
                            double firstPieceMacroExtremeParameter = extremeParametersOnFinalSideOfFirstPiece.Max();
                            double secondPieceMacroExtremeParameter = extremeParametersOnInitalSideOfSecondPiece.Max();
                            return Math.Max(firstPieceMacroExtremeParameter, secondPieceMacroExtremeParameter);
                        }
                        else
                        {
                            double firstMacroExtremeParameter = GetLargestExtremeParameter(macroDefinitions, leftHandSideMacro);
                            double secondMacroExtremeParameter = GetLargestExtremeParameter(macroDefinitions, rightHandSideMacro);
                            // Two uniform macros with equal values need no extra gap, because the
                            // profiles match. For example, 12 against 12.0004 gives 0, while 12
                            // against 15 gives 15.
                            if (Math.Abs(firstMacroExtremeParameter - secondMacroExtremeParameter) < _TOLD3)
                            {
                                initialSpace = 0.0;
                            }
                            else
                            {
                                initialSpace = Math.Max(firstMacroExtremeParameter, secondMacroExtremeParameter);
                            }
                        }
                    }
                }
            }
            return initialSpace;
        }

        /// <summary>
        /// The problem we have is that the first macro in UT10 and UT11 out put macros has the end point
        /// because the width is bigger than needed so we need to correct to avoid 
        /// that drilling over the extrusion 
        /// </summary>
        /// <param name="alsavanData"></param>
        /// <param name="macroDefinitions"></param>
        /// <returns></returns>
        internal static bool CalculationOfInitialSpacing(AlsavanData alsavanData, List<MacroDefinition> macroDefinitions)
        {
            var initialSpace = 0.0;
            if (alsavanData.Pieces.Count > 1)
            {
                var leftHandSideMacro = GetRightSideMacro(alsavanData.Pieces[0]);
                var rightHandSideMacro = GetLeftSideMacro(alsavanData.Pieces[1]);
                // If one of the side is null, set the initial space to the out side extreme macro coordinate
                if (leftHandSideMacro == null || rightHandSideMacro == null)
                {
                    if (leftHandSideMacro != null)
                    {
                        double firstMacroExtremeParameter = GetLargestExtremeParameter(macroDefinitions, leftHandSideMacro);
                        if (firstMacroExtremeParameter > initialSpace)
                        {
                            initialSpace = firstMacroExtremeParameter;
                        }
                    }
                    if (rightHandSideMacro != null)
                    {
                        double secondMacroExtremeParameter = GetLargestExtremeParameter(macroDefinitions, rightHandSideMacro);
                        if (secondMacroExtremeParameter > initialSpace)
                        {
                            initialSpace = secondMacroExtremeParameter;
                        }
                    }
                }
                // Prefix equality is checked before the tool type, so macros of different families
                // are left unexamined.
                if (leftHandSideMacro != null && rightHandSideMacro != null &&
                    leftHandSideMacro.MacroPreFix.Equals(rightHandSideMacro.MacroPreFix))
                {
                    NotchingTool firstTool = GetMacroToolType(leftHandSideMacro, macroDefinitions);
                    NotchingTool secondTool = GetMacroToolType(rightHandSideMacro, macroDefinitions);
                    if (firstTool == NotchingTool.Triangular && secondTool == NotchingTool.Triangular)
                    {
                        var extremeParametersOnFinalSideOfFirstPiece = GetExtremeParameterValues(leftHandSideMacro,
                                                                                                  macroDefinitions);
                        var extremeParametersOnInitalSideOfSecondPiece = GetExtremeParameterValues(rightHandSideMacro,
                                                                                                   macroDefinitions);
                        if (extremeParametersOnFinalSideOfFirstPiece.Count == extremeParametersOnInitalSideOfSecondPiece.Count &&
                            extremeParametersOnInitalSideOfSecondPiece.Count > 0)
                        {
                            bool allParametersAreTheSame =
                               AllParametersAreTheSame(extremeParametersOnInitalSideOfSecondPiece,
                                                        extremeParametersOnFinalSideOfFirstPiece);
                            if (allParametersAreTheSame)
                            {
                                // we only need one dimension on second value because they are the same
                                double firstMacroExtremeParameter =
                                    extremeParametersOnFinalSideOfFirstPiece.FirstOrDefault();
                                double secondMacroExtremeParameter =
                                    extremeParametersOnInitalSideOfSecondPiece.FirstOrDefault();
                                if (Math.Abs(firstMacroExtremeParameter - secondMacroExtremeParameter) < _TOLD3)
                                {
                                    return true;
                                }
                                if (firstMacroExtremeParameter > secondMacroExtremeParameter)
                                {
                                    return true;
                                }
                                return true;
                            }
                        }
                    }
                }
            }
            return true;
        }

        /// <summary>
        /// Determines if all parameters are the same
        /// </summary>
        /// <param name="extremeParametersOnInitalSideOfSecondPiece">The second Macro where we want to compare extreme parameters</param>
        /// <param name="extremeParametersOnFinalSideOfFirstPiece">The first Macro where we want to compare extreme parameters</param>
        /// <returns> 
        /// <remarks>
        /// If all parameters are the same on each macro return true otherwise return false
        /// </remarks>
        /// </returns>
        private static bool AllParametersAreTheSame(List<double> extremeParametersOnInitalSideOfSecondPiece, List<double> extremeParametersOnFinalSideOfFirstPiece)
        {
            // Check all values on first piece are the same
            bool result = AllParametersAreTheSame(extremeParametersOnFinalSideOfFirstPiece);
            if (!result)
            {
                return false;
            }
            // Check all values on second piece are the same
            result = AllParametersAreTheSame(extremeParametersOnInitalSideOfSecondPiece);
            return result;
        }

        /// <summary>
        /// Determines if the parameters are the same in the macro
        /// </summary>
        /// <param name="extremeParameters">The Macro where we need to inspect the extreme parameters</param>
        /// <returns> 
        /// <remarks>
        ///  If all parameters are the same on each macro return true otherwise return false
        ///  </remarks>
        /// </returns>
        private static bool AllParametersAreTheSame(List<double> extremeParameters)
        {
            // The list must not be empty, because element 0 is read unconditionally. Callers
            // guarantee this with their Count > 0 check.
            var extremeParamter = extremeParameters[0];
            var allParametersAreTheSame = true;
            for (int i = 1; i < extremeParameters.Count; i++)
            {
                // Every later value is compared with the first one, not with its neighbour. So {0,
                // 0.0008, 0.0016} fails even though each step is within tolerance.
                if (Math.Abs(extremeParamter - extremeParameters[i]) > _TOLD3)
                {
                    allParametersAreTheSame = false;
                }
            }
            return allParametersAreTheSame;
        }

        /// <summary>
        /// Determines which tool to use with macro
        /// </summary>
        /// <param name="macro">The macro we want to know which tool we need</param>
        /// <param name="macroDefinitions">The macroDefinition list</param>
        /// <returns> 
        /// <remarks>
        ///  If finds nothing in the search return NotSet
        /// </remarks>
        /// </returns>
        private static NotchingTool GetMacroToolType(AlsavanMacro macro, List<MacroDefinition> macroDefinitions)
        {
            var notchingToolType = NotchingTool.NotSet;
            string macroNameToLookFor = macro.MacroPreFix;

            //Try to find the entry for the macro in Enoc file.
            var firstMacroDef =
               macroDefinitions.SingleOrDefault(
                   s => s.MacroName.Equals(macroNameToLookFor));
            if (firstMacroDef != null)
            {
                //Get the tool for the macro
                notchingToolType = firstMacroDef.Tool;
            }
            return notchingToolType;
        }

        /// <summary>
        /// Get all the extremes parameters for a given Macro
        /// </summary>
        /// <param name="macro">The input macro we want to know which initial extreme values we need</param>
        /// <param name="macroDefinitions">All all macros definition in format Enoc</param>
        /// <returns>
        /// <remarks>
        ///  Returns empty if no match is found
        /// </remarks></returns>
        private static List<double> GetExtremeParameterValues(AlsavanMacro macro, List<MacroDefinition> macroDefinitions)
        {
            var extremeValues = new List<double>();
            string macroNameToLookFor = macro.MacroPreFix;
            var firstMacroDef =
                macroDefinitions.SingleOrDefault(
                    s => s.MacroName.Equals(macroNameToLookFor));
            if (firstMacroDef != null)
            {
                double parameterValue;
                // The result follows the definition's parameter order. Parameters the macro does
                // not carry are skipped, so its count can be smaller than the definition's.
                foreach (var macroParameter in firstMacroDef.KeyExtremetityParameters)
                {
                    if (macro._NumericParameters.TryGetValue(macroParameter, out parameterValue))
                    {
                        extremeValues.Add(parameterValue);
                    }
                }
            }
            return extremeValues;
        }

        /// <summary>
        /// Get the largest extreme parameter on macro
        /// </summary>
        /// <param name="macroDefinitions">All macros definitions in format Enoc</param>
        /// <param name="macro">The macro we want to inspect</param>
        /// <returns>
        /// <remarks>
        /// Return double.MinValue if no match is found
        /// </remarks></returns>
        private static double GetLargestExtremeParameter(List<MacroDefinition> macroDefinitions, AlsavanMacro macro)
        {
            // The starting value is double.MinValue, so callers compare the result against 0
            // instead of using it directly.
            double largestParameter = double.MinValue;
            string macroNameToLookFor = macro.MacroPreFix;
            var firstMacroDef =
                macroDefinitions.SingleOrDefault(
                    s => s.MacroName.Equals(macroNameToLookFor));
            if (firstMacroDef != null)
            {
                double parameterValue;
                foreach (var macroParameter in firstMacroDef.KeyExtremetityParameters)
                {
                    if (macro._NumericParameters.TryGetValue(macroParameter, out parameterValue))
                    {
                        if (parameterValue > largestParameter)
                        {
                            largestParameter = parameterValue;
                        }
                    }
                }
            }
            return largestParameter;
        }

        /// <summary>
        /// Get Right Side Macro 
        /// </summary>
        /// <param name="alsavanPiece">The input Alsavan piece to get macro from</param>
        /// <returns>
        /// <remarks>
        /// If no macro is found return null
        /// </remarks></returns>
        private static AlsavanMacro GetRightSideMacro(AlsavanPiece alsavanPiece)
        {
            AlsavanMacro rightSideMacro = null;
            foreach (var piecemacro in alsavanPiece.Macros)
            {
                // The first macro at the Final end wins. Any later Final macros on the same piece
                // are ignored.
                AlsavanMacro.PieceEnd macroEnd = piecemacro.GetMacroEnd();
                if (macroEnd == AlsavanMacro.PieceEnd.Final)
                {
                    rightSideMacro = piecemacro;
                    break;
                }
            }
            return rightSideMacro;
        }


        /// <summary>
        /// Get Left Side Macro 
        /// </summary>
        /// <param name="alsavanPiece">The input Alsavan piece to get macro from</param>
        /// <returns>
        /// <remarks>
        /// If no macro is found return null
        /// </remarks></returns>
        private static AlsavanMacro GetLeftSideMacro(AlsavanPiece alsavanPiece)
        {
            AlsavanMacro leftSideMacro = null;
            foreach (var piecemacro in alsavanPiece.Macros)
            {
                AlsavanMacro.PieceEnd macroEnd = piecemacro.GetMacroEnd();
                // The first macro at the Initial end wins.
                if (macroEnd == AlsavanMacro.PieceEnd.Initial)
                {
                    leftSideMacro = piecemacro;
                    break;
                }
            }
            return leftSideMacro;
        }

        /// <summary>
        /// Calculate Space between detailssurrent configuration of alsavan file
        /// </summary>
        /// <param name="alsavanData">Date representing one line of information from alsavan file</param>
        /// <param name="supportedMacros">Specifies the macro supported, PLC/3D or mill </param>
        /// <param name="macroDefinitions">Specifies the macro definition</param>
        /// <param name="macroTools">Specifies tool Id's in the PLC, PLC/3D or mill </param>
        /// <returns> the shortest account possible between details 
        ///</returns>
        internal static double CalculateSpaceBetweenDetails(AlsavanData alsavanData, IMacrosSupported supportedMacros, List<MacroDefinition> macroDefinitions, IMacrosTools macroTools)
        {
            // If any macro is unsupported, the spacing is 0, not a partial result.
            var containsOnlySupportedMacros = CheckBarContainsOnlySupportedMacros(alsavanData, supportedMacros);
            // How far into the details the machine is going to drill
            double macroSpace = 0;

            // If contains only supported macros, calculate macro spacing
            if (containsOnlySupportedMacros)
            {
                macroSpace = CalculateMacroSpacing(alsavanData, macroDefinitions, macroSpace, macroTools);
            }

            return macroSpace;
        }

        /// <summary>
        /// Calculate Space between detailssurrent configuration of alsavan file
        /// </summary>
        /// <param name="alsavanData">Date representing one line of information from alsavan file</param>
        /// <param name="machineSetUp">IMachineSetUp has information about Specifies the macro supported, PLC/3D or mill </param>
        /// <returns> the shortest account possible between details 
        ///</returns>
        internal static double CalculateSpaceBetweenDetails(AlsavanData alsavanData, IMachineSetUp machineSetUp)
        {
            var containsOnlySupportedMacros = CheckBarContainsOnlySupportedMacros(alsavanData, machineSetUp);
            // How far into the details the machine is going to drill
            double macroSpace = 0;

            // If contains only supported macros, calculate macro spacing
            if (containsOnlySupportedMacros)
            {
                macroSpace = CalculateMacroSpacing(alsavanData, machineSetUp);
            }

            return macroSpace;
        }

        /// <summary>
        /// Determines how long forward or backward in the extrusion the software needs to prepare it's macros
        /// </summary>
        /// <param name="alsavanData">Date representing one line of information from alsavan file</param>
        /// <param name="macroDefinitions">Information on how to use macros</param>
        /// <param name="space">the minimum space</param>
        /// <param name="macroTools">specifies the macro tools Id</param>
        /// <returns>distance between details </returns>
        internal static double CalculateMacroSpacing(AlsavanData alsavanData, List<MacroDefinition> macroDefinitions, double space, IMacrosTools macroTools)
        {
            // The returned space is the maximum over every macro of every piece, starting from the
            // passed-in space.
            foreach (var piece in alsavanData.Pieces)
            {
                foreach (var macro in piece.Macros)
                {
                    // The tool width is read again for each macro.
                    space = GetSpacingForMacro(macroDefinitions, space, macro, macroTools.RectangularToolWidth());
                }
            }
            return space;
        }

        /// <summary>
        /// Determines how long forward or backward in the extrusion the software needs to prepare it's macros
        /// </summary>
        /// <param name="alsavanData">Date representing one line of information from alsavan file</param>
        /// <param name="machineSetUp">Information on how to use macros</param>
        /// <returns>distance between details </returns>
        internal static double CalculateMacroSpacing(AlsavanData alsavanData, IMachineSetUp machineSetUp)
        {
            double space = 0;
            foreach (var piece in alsavanData.Pieces)
            {
                foreach (var macro in piece.Macros)
                {
                    // Macros() is called again for each macro, so the definition list is rebuilt
                    // for each macro.
                    space = GetSpacingForMacro(machineSetUp.Macros(), space, macro, machineSetUp.RectangularToolWidth());
                }
            }
            return space;
        }

        /// <summary>
        /// Finds notching tool type (if is triangular or rectangular) in inside macroDefinitions list macro reference is in input macro chain
        /// </summary>
        /// <param name="macroDefinitions">List of all macros</param>
        /// <param name="macro">specifies the macro we are trying to look up </param>
        /// <returns>The NotchingTool </returns>
        private static NotchingTool GetNotchingToolForMacro(List<MacroDefinition> macroDefinitions, AlsavanMacro macro)
        {
            var notchingToolType = NotchingTool.NotSet;
            string macroNameToLookFor = macro.MacroPreFix;

            var def = macroDefinitions.SingleOrDefault(s => s.MacroName.Equals(macroNameToLookFor));
            if (def != null)
            {
                notchingToolType = def.Tool;
            }

            return notchingToolType;
        }

        /// <summary>
        /// Calculate the minimum space between the macro and the extrusion
        /// </summary>
        /// <param name="macroDefinitions">Macro definition</param>
        /// <param name="space">minimum space</param>
        /// <param name="macro">Macro input</param>
        /// <param name="toolWidth">Tool width</param>
        /// <returns>The minimum space needed</returns>
        private static double GetSpacingForMacro(List<MacroDefinition> macroDefinitions, double space, AlsavanMacro macro, double toolWidth)
        {
            string macroNameToLookFor = macro.MacroPreFix;

            var spaceForMacroCalc = macroDefinitions.SingleOrDefault(s => s.MacroName.Equals(macroNameToLookFor));
            if (spaceForMacroCalc != null)
            {
                double parameterValue;
                foreach (var macroParameter in spaceForMacroCalc.KeyExtremetityParameters)
                {
                    if (macro._NumericParameters.TryGetValue(macroParameter, out parameterValue))
                    {
                        // Triangular tools need as much space as the extremity value itself.
                        if (spaceForMacroCalc.Tool == NotchingTool.Triangular)
                        {
                            if (parameterValue > space)
                            {
                                space = parameterValue;
                            }
                        }
                        else if (spaceForMacroCalc.Tool == NotchingTool.Rectangular)
                        {
                            // Rectangular tools need the tool width minus the parameter. For
                            // example, width 50 and parameter 20 gives 30, and a parameter wider
                            // than the tool gives a negative value that never raises space.
                            // Definitions with other tool types contribute nothing.
                            var spaceForMacroCalcRect = toolWidth - parameterValue;
                            if (spaceForMacroCalcRect > space)
                            {
                                space = spaceForMacroCalcRect;
                            }
                        }
                    }
                }
            }
            return space;
        }

        /// <summary>
        /// Calculate the minimum space between the macro and the extrusion
        /// </summary>
        /// <param name="machineSetUp">MachineSetUp on how to calculate space</param>
        /// <param name="space">minimum space</param>
        /// <param name="macro">Macro input</param>
        /// <returns>The minimum space needed</returns>
        private static double GetSpacingForMacro(IMachineSetUp machineSetUp, double space, AlsavanMacro macro)
        {
            // The lookup key here is the first two characters of the macro name, not MacroPreFix.
            // Names shorter than 2 characters throw.
            string macroNameToLookFor = macro._MacroName.Substring(0, 2);

            var spaceForMacroCalc = machineSetUp.Macros().SingleOrDefault(s => s.MacroName.Equals(macroNameToLookFor));
            if (spaceForMacroCalc != null)
            {
                double parameterValue;
                foreach (var macroParameter in spaceForMacroCalc.KeyExtremetityParameters)
                {
                    if (macro._NumericParameters.TryGetValue(macroParameter, out parameterValue))
                    {
                        if (spaceForMacroCalc.Tool == NotchingTool.Triangular)
                        {
                            if (parameterValue > space)
                            {
                                space = parameterValue;
                            }
                        }
                        else if (spaceForMacroCalc.Tool == NotchingTool.Rectangular)
                        {
                            var spaceForMacroCalcRect = machineSetUp.RectangularToolWidth() - parameterValue;
                            if (spaceForMacroCalcRect > space)
                            {
                                space = spaceForMacroCalcRect;
                            }
                        }
                    }
                }
            }
            return space;
        }
    }
}
