/*
 * Maps tool diameters to tool codes by keying a dictionary on diameter times 1000, cast to int.
 * Add, Delete and GetHoleCode derive the key the same way, so diameters that differ by less than a
 * thousandth can share a key.
 */
using System.Collections.Generic;

namespace ObteVel.Tools
{
    public class ToolDictionaryWrapper
    {
        private const int MULTIPLIER = 1000;
        private readonly Dictionary<int, string> _toolsDirectionary;

        public ToolDictionaryWrapper()
        {
            _toolsDirectionary = new Dictionary<int, string>();
        }

        public void Add(double diameter, string toolCode)
        {
            // The cast truncates toward zero: 12.3456 gives key 12345, and 12.3459 gives the same
            // key.
            var key = (int)(MULTIPLIER * diameter);
            // Dictionary.Add throws ArgumentException when the key is already present, for example
            // after adding 10.0 and then 10.0004.
            _toolsDirectionary.Add(key, toolCode);
        }

        public void Delete(double diameter)
        {
            var key = (int)(MULTIPLIER * diameter);

            // Removing a diameter that has no entry leaves the dictionary unchanged and raises no
            // error.
            _toolsDirectionary.Remove(key);

        }

        public string GetHoleCode(double diameter)
        {
            // An unmatched diameter returns an empty string, not null.
            string sHoleCode = string.Empty;

            int key = (int)(MULTIPLIER * diameter);

            if (_toolsDirectionary.ContainsKey(key))
            {
                sHoleCode = _toolsDirectionary[key];
            }

            return sHoleCode;

        }
    }

}
