using ObteVel.Enums;
using ObteVel.Tools;

namespace ObteVel.EntityClasses
{
    /// <summary>
    /// Class to set the tools
    /// </summary>
    public class ToolSet
    {
        /// <summary>
        /// Indicates if the machine has a scribe tool or not
        /// </summary>
        public bool HasScribeTool;

        /// <summary>
        ///Gets and Sets the tool wrapper class of dictionary with all tools Us, Ut, Up etc
        /// </summary>
        public ToolDictionaryWrapper tools { get; set; }

        /// <summary>
        /// Gets and Sets the face we are operating next to 
        /// </summary>
        public AlsavanFace Face { get; set; }

        /// <summary>
        /// Gets and Sets the scribe tool information 
        /// </summary>
        public ScribingTool ScribingTool { get; set; }

        /// <summary>
        /// Each tool set starts with no scribe tool, an empty tool dictionary and a default
        /// scribing tool.
        /// </summary>
        public ToolSet(AlsavanFace face)
        {
            Face = face;
            HasScribeTool = false;
            tools = new ToolDictionaryWrapper();
            ScribingTool = new ScribingTool();
        }

        /// <summary>
        /// Gets the Tool Code or Notch Code From "Setup_Drill_Media"
        /// </summary>
        /// <param name="diameter">Diameter of the hole</param>
        /// <returns>
        /// The Tool code used on the line to locate its setup data from "Setup_Drill_Media"
        /// </returns>
        /// <remarks>
        /// "Setup_Drill_Media" is just typical media setup format, it may need some modification depending on the format and name
        /// </remarks>
        public string GetToolCode(double diameter)
        {
            // The hole diameter is mapped to a tool code through the tool dictionary.
            return tools.GetHoleCode(diameter);
        }
    }
}
