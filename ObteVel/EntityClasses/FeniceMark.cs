/*
 * Holds a piece mark and its X. The setter trims the text, cuts it to 12 characters and turns
 * spaces into underscores, so ' AB 12 ' becomes 'AB_12'.
 */
using System.IO;
using ObteVel.Interfaces;

namespace ObteVel.EntityClasses
{
	public class FeniceMark : IOutput
	{
		private string _Mark;

		public string Mark
		{
			get { return _Mark; }
			set
			{
				string tempString = value.Trim();

				_Mark = InvokeMarkRules(value, tempString);
				
			}
		}

		private static string InvokeMarkRules(string value, string tempString)
		{
			if (tempString.Length > 12)
			{
				tempString = tempString.Substring(0, 12);
			}
			tempString = tempString.Replace(" ", "_");

			return tempString;
		}

		public double X { get; set; }

		public void Write(StreamWriter streamOutputFile, int numberOfDecimalPlaces)
		{
			// Mark stays null until the setter runs, so an unset mark writes no line.
			if (Mark != null)
			{
				streamOutputFile.WriteLine("[MARK] X{0}  N:{1}", X, Mark);
			}
		}
	}
}
