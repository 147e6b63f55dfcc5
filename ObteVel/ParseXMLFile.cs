/*
 * Reads a machine parameter XML file into tool sets for four faces, macro definitions, a
 * rectangular tool width and output options, and returns them through several interfaces. Until
 * Load runs, the tool sets and macro list are empty, the width is zero and decimal places default
 * to 2. Load parses the XML with DTD processing prohibited, then runs four passes, each scanning
 * all descendants of the root for its own element names. Any exception is printed and turns into a
 * false return, and whatever was read before the failure stays in place.
 */
using ObteVel.Enums;
using ObteVel.EntityClasses;
using ObteVel.Interfaces;
using ObteVel.Properties;
using ObteVel.Tools;

using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;

using System.Xml;
using System.Xml.Linq;


namespace ObteVel
{
    public class ParseXMLFile : IMachineSetUp, IMachineParameters, IMacrosSupported, IMacrosTools,IAlsavanParameters
    {
        private readonly ToolSet _webToolSet;
        private readonly ToolSet _topFlangeToolSet;
        private readonly ToolSet _BottomFlangeToolSet;
        private readonly ToolSet _rearWebToolSet;
        private readonly List<MacroDefinition> _macros;

        private double _RectangularToolWidth;
        private bool _bPopMarks;
        private bool bScribeData;
        private bool _bOutputMacros;
        private int _numberOfDecimalPlaces;
        private StationaryVice _stationaryVice;
        private string _macroIdentification;

        
        /// <summary>
        /// The three output flags are set only by ProcessOutputOptions and stay false when the
        /// matching attribute is absent.
        /// </summary>
        public bool OutputPopMarks { get; private set; }
        public bool OutputScribeData { get; private set; }
        public bool OutputMacros { get; private set; }
        /// <summary>
        /// Starts at 2 from the constructor and changes only when an OutputOptions element carries
        /// NumberOfDecimalPlaces.
        /// </summary>
        public int NumberOfDecimalPlaces { get; private set; }
        /// <summary>
        /// Set to "[MAC]" in the constructor; nothing in this class's parsing changes it.
        /// </summary>
        public string MacroElementIdentifier { get; private set; }

        public ParseXMLFile()
        {
            // Face letters map to tool sets as A bottom flange, B top flange, C web and D rear
            // web; GetCurrentToolSet uses the same mapping when reading ToolSet elements.
            _BottomFlangeToolSet = new ToolSet(AlsavanFace.A);
            _topFlangeToolSet = new ToolSet(AlsavanFace.B);
            _webToolSet = new ToolSet(AlsavanFace.C);
            _rearWebToolSet = new ToolSet(AlsavanFace.D);
            _macros = new List<MacroDefinition>();
            _RectangularToolWidth = 0;
            NumberOfDecimalPlaces = 2;
            MacroElementIdentifier = "[MAC]";
        }


        public bool Load(string fileName)
        {
            bool isOk = true;
            try
            {
                XDocument xml;
                var settings = new XmlReaderSettings { DtdProcessing = DtdProcessing.Prohibit, XmlResolver = null };
                using (XmlReader reader = XmlReader.Create(fileName, settings))
                {
                    xml = XDocument.Load(reader);
                }

                if (xml.Root != null)
                {
                    // Each pass searches the whole tree on its own, so the order of passes does
                    // not change what is read, but an exception in one pass skips the passes after
                    // it.
                    ProcessToolSets(xml);
                    ProcessMacros(xml);
                    ProcessRectangularToolWidth(xml);
                    ProcessOutputOptions(xml);
                }

            }
            catch (Exception e)
            {

                // The resource string is used as a format string, with the exception message as
                // its argument.
                System.Console.WriteLine(Resources.ErrorLoadingXMLCoonfigurationFile, e.Message);
                isOk = false;
            }

            return isOk;

        }

        /// <summary>
        /// Reads every OutputOptions element in document order, so an attribute on a later element
        /// overrides the same one on an earlier element. Unknown attributes are ignored; bool.Parse
        /// accepts only true or false in any letter case and int.Parse uses the current culture,
        /// and a bad value throws out to Load.
        /// </summary>
        private void ProcessOutputOptions(XDocument xml)
        {
            if (xml.Root != null)
            {
                IEnumerable<XElement> outputOption = from options in xml.Root.Descendants("OutputOptions")
                                                     select options;

                foreach (var option in outputOption)
                {
                    if (option.HasAttributes)
                    {
                        foreach (XAttribute attr in option.Attributes())
                        {
                            if (attr.Name == "OutputScribeData")
                            {
                                OutputScribeData = bool.Parse(attr.Value);
                            }

                            else if (attr.Name == "OutputPopMarks")
                            {
                                OutputPopMarks = bool.Parse(attr.Value);
                            }
                            else if (attr.Name == "OutputMacros")
                            {
                                OutputMacros = bool.Parse(attr.Value);
                            }
                            else if (attr.Name == "NumberOfDecimalPlaces")
                            {
                                NumberOfDecimalPlaces = int.Parse(attr.Value);

                            }
                        }

                    }
                }
            }
        }

        /// <summary>
        /// When several Width values exist the last one read wins; with none, the width stays at
        /// the constructor's zero.
        /// </summary>
        private void ProcessRectangularToolWidth(XDocument xml)

        {
            if (xml.Root != null)
            {
                IEnumerable<XElement> toolSets = from toolSetsElement in xml.Root.Descendants("RectangularToolWidth")
                                                 select toolSetsElement;

                foreach (XElement toolSetElement in toolSets)
                {
                    XElement toolElement = toolSetElement.Element("Width");

                    if (toolElement != null)
                    {
                        // Read with the invariant culture, as the tool diameters are, so a
                        // .par file gives the same value on any machine.
                        _RectangularToolWidth = double.Parse(toolElement.Value, CultureInfo.InvariantCulture);
                    }
                }
            }
        }

        private void ProcessMacros(XDocument xml)
        {
            if (xml.Root != null)
            {
                // Every Group element in the tree is used, so Group elements that are nested
                // inside other groups are processed too.
                IEnumerable<XElement> macroGroups = from groups in xml.Root.Descendants("Group")
                                                    select groups;


                foreach (XElement groupElement in macroGroups)
                {
                    // A Group without a GroupCode attribute gets code 1; GroupCode="3" gives 3,
                    // and a non-numeric value throws out to Load.
                    var groupCode = 1;

                    XAttribute xGroupCode = groupElement.Attribute("GroupCode");
                    if (xGroupCode != null)
                    {
                        groupCode = int.Parse(xGroupCode.Value);
                    }

                    IEnumerable<XElement> macroElements = groupElement.Elements("Macro");

                    ProcessMacro(macroElements,groupElement, groupCode);


                }
            }
        }

        /// <summary>
        /// Builds one MacroDefinition per Macro element and appends it to _macros, which is never
        /// cleared, so each further Load call adds to the macros already held.
        /// </summary>
        private void ProcessMacro(IEnumerable<XElement> macroElements, XElement groupElements, int groupCode)
        {
            foreach (XElement macroElement in macroElements)
            {
                XElement groupElement = groupElements.Element("Group");
                var extremeParameters = new List<string>();
                // Stays NotSet unless a recognised ToolType is found.
                var macroTool = NotchingTool.NotSet;
                var macroEnds = new List<MacroEnds>();
                string prefix = string.Empty;
                XElement preFixName = macroElement.Element("Prefix");
                if (preFixName != null)
                {
                    // The string cast gives null when the Prefix element has no PreFixCode
                    // attribute, replacing the empty default; a Macro with no Prefix element keeps
                    // the empty string.
                    prefix = (string)preFixName.Attribute("PreFixCode");
                }
                
                

                ProcessEnds(macroElement, macroEnds);

                ProcessExtremeParameters(macroElement, extremeParameters);

                macroTool = ProcessToolType(macroElement, macroTool);

                var macroDef = new MacroDefinition(prefix, groupCode, macroTool, extremeParameters,macroEnds);

                _macros.Add(macroDef);
            }
        }

        /// <summary>
        /// Returns the tool passed in unless a ToolType element's Type is exactly Triangular or
        /// Rectangular, compared case-sensitively.
        /// </summary>
        private static NotchingTool ProcessToolType(XElement macroElement, NotchingTool currentNotchingTool)
        {
            XElement toolType = macroElement.Element("ToolType");

            if (toolType != null)
            {
                var toolType1 = (string)toolType.Attribute("Type");
                // A ToolType element without a Type attribute leaves toolType1 null, so this call
                // throws and Load returns false.
                if (toolType1.Equals("Triangular"))
                {
                    currentNotchingTool = NotchingTool.Triangular;
                }

                else if (toolType1.Equals("Rectangular"))
                {
                    currentNotchingTool = NotchingTool.Rectangular;

                }
            }
            return currentNotchingTool;
        }

        /// <summary>
        /// Collects the text of every Parameter under any ExtremeParameters child in document
        /// order, keeping duplicates.
        /// </summary>
        private static void ProcessExtremeParameters(XElement macroElement, List<string> extremeParameters)
        {
            IEnumerable<XElement> parameters = macroElement.Elements("ExtremeParameters");

            foreach (XElement paramElement in parameters.Elements("Parameter"))
            {
                extremeParameters.Add(paramElement.Value);

            }
        }

        /// <summary>
        /// Only the exact texts I, F and M become ends; any other End text, including lowercase or
        /// padded forms, is dropped without error.
        /// </summary>
        private static void ProcessEnds(XElement macroElement, List<MacroEnds> ends)
        {
            IEnumerable<XElement> macroEnds = macroElement.Elements("Ends");

            foreach (XElement endElement in macroEnds.Elements("End"))
            {
                string endOfMacro = endElement.Value;

                MacroEnds thisEnd = MacroEnds.NotSet;

                if (endOfMacro.Equals("I"))
                {
                    thisEnd = MacroEnds.I;
                }
                else if (endOfMacro.Equals("F"))
                {
                    thisEnd = MacroEnds.F;
                }
                else if (endOfMacro.Equals("M"))
                {
                    thisEnd = MacroEnds.M;
                }
                if (thisEnd != MacroEnds.NotSet)
                {
                    ends.Add(thisEnd);
                }

            }
        }

        private void ProcessToolSets(XDocument xml)
        {
            if (xml.Root != null)
            {
                // ToolSet elements without a Face child, or whose level is not A, B, C or D, are
                // skipped.
                IEnumerable<XElement> toolSets = from toolSetsElement in xml.Root.Descendants("ToolSet")
                                                 select toolSetsElement;

                foreach (XElement toolSetElement in toolSets)
                {
                    XElement faceElement = toolSetElement.Element("Face");
                    if (faceElement != null)
                    {
                        // A Face element without a level attribute gives null here, and
                        // GetCurrentToolSet then throws on faceCode.Equals, failing Load.
                        string faceCode = (string)faceElement.Attribute("level");

                        ToolSet currentToolSet = GetCurrentToolSet(faceCode);

                        if (currentToolSet != null)
                        {
                            ProcessCurrentToolSet(toolSetElement, currentToolSet);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Reads tools from every Sizes child first, then the scribe tool settings of the same
        /// ToolSet element.
        /// </summary>
        private static void ProcessCurrentToolSet(XElement toolSetElement, ToolSet currentToolSet)
        {
            IEnumerable<XElement> sizes = toolSetElement.Elements("Sizes");

            ProcessToolElement(currentToolSet, sizes);

            ProcessScribeToolElement(toolSetElement, currentToolSet);

        }

        /// <summary>
        /// Applies the ScribeTool attributes in the order they appear: Exists sets HasScribeTool,
        /// while Code, Diameter and Depth fill ScribingTool; unknown attributes are ignored and a
        /// bad number throws.
        /// </summary>
        private static void ProcessScribeToolElement(XElement toolSetElement, ToolSet currentToolSet)
        {
            XElement scribeToolElement = toolSetElement.Element("ScribeTool");
            if (scribeToolElement != null)
            {
                if (scribeToolElement.HasAttributes)
                {
                    foreach (XAttribute attr in scribeToolElement.Attributes())
                    {
                        if (attr.Name == "Exists")
                        {
                            currentToolSet.HasScribeTool = bool.Parse(attr.Value);
                        }

                        else if (attr.Name == "Code")
                        {
                            currentToolSet.ScribingTool.ToolCode = attr.Value;
                        }
                        else if (attr.Name == "Diameter")
                        {
                            currentToolSet.ScribingTool.Diameter = double.Parse(attr.Value, CultureInfo.InvariantCulture);
                        }
                        else if (attr.Name == "Depth")
                        {
                            currentToolSet.ScribingTool.Depth = double.Parse(attr.Value, CultureInfo.InvariantCulture);
                        }
                    }
                }
            }
        }

        private static void ProcessToolElement(ToolSet currentToolSet, IEnumerable<XElement> sizes)
        {
            foreach (XElement toolElement in sizes.Elements("Tool"))
            {
                // The explicit double conversion of XAttribute uses invariant XML number format;
                // a missing Diameter throws.
                var diameter = (double)toolElement.Attribute("Diameter");

                // The string cast gives null when the Code attribute is missing.
                var toolCode = (string)toolElement.Attribute("Code");

                currentToolSet.tools.Add(diameter, toolCode);
            }
        }

        /// <summary>
        /// Matches the level text case-sensitively against single letters; anything else returns
        /// null, which ProcessToolSets skips.
        /// </summary>
        private ToolSet GetCurrentToolSet(string faceCode)
        {
            ToolSet currentToolSet = null;

            if (faceCode.Equals("A"))
            {
                currentToolSet = _BottomFlangeToolSet;
            }
            else if (faceCode.Equals("B"))
            {
                currentToolSet = _topFlangeToolSet;

            }
            else if (faceCode.Equals("C"))
            {
                currentToolSet = _webToolSet;

            }
            else if (faceCode.Equals("D"))
            {
                currentToolSet = _rearWebToolSet;

            }
            return currentToolSet;
        }

        /// <summary>
        /// Each getter returns the held ToolSet instance itself, so later changes made through it
        /// are seen by this object too.
        /// </summary>
        public ToolSet GetWebToolSet()
        {
            return _webToolSet;

        }

        public ToolSet GetTopFlangeToolSet()
        {
            return _topFlangeToolSet;
        }

        public ToolSet GetBottomFlangeToolSet()
        {
            return _BottomFlangeToolSet;
        }

        public ToolSet GetRearWebToolSet()
        {
            return _rearWebToolSet;
        }

        /// <summary>
        /// Fixed at Top; the parameter file has no effect on it.
        /// </summary>
        public StationaryVice GetStationaryVicePosition()
        {
            return StationaryVice.Top;
        }

        /// <summary>
        /// Builds one name per end of each macro, so a macro with no ends adds nothing and a macro
        /// with two ends adds two names.
        /// </summary>
        public List<string> GetListOfMacrosSupported()
        {

            var macrosSupported = new List<string>();
            
            foreach (MacroDefinition macro in _macros)
            {
                string macroName;
                foreach (MacroEnds end in macro.Ends)
                {
                   
                    // form full name of macro
                    macroName = string.Format("{0}{1}0{2}", macro.MacroName,end.ToString(),macro.GroupCode);
                  

                    macrosSupported.Add(macroName);
                }
            }
            
            return macrosSupported;



        }

        /// <summary>
        /// Returns the internal list itself, so a caller that changes it changes what this object
        /// holds.
        /// </summary>
        public List<MacroDefinition> Macros()
        {
            return _macros;
        }

        public double RectangularToolWidth()
        {
            return _RectangularToolWidth;
        }

        /// <summary>
        /// Fixed at true; the parameter file does not affect it.
        /// </summary>
        public bool HasRotatingBlade()
        {
            return true;
        }
    }
}
