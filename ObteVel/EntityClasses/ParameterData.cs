/*
 * Shared storage of text and numeric parameters keyed by code, created empty; Dictionary.Add
 * rejects a second entry with the same key.
 */
using System.Collections.Generic;
using AC.StruCam;

namespace ObteVel.EntityClasses
{
    public class ParameterData
    {
        public Dictionary<string, string> _TextParameters { get; set; }
        public Dictionary<string, double> _NumericParameters { get; set; }


        public ParameterData()
        {
            _TextParameters = new Dictionary<string, string>();
            _NumericParameters = new Dictionary<string, double>();
        }
    }
}
