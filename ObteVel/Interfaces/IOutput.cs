/*
 * Implemented by AlsavanMacro and AlsavanProfile to write themselves with given decimal places.
 */
using System.IO;

namespace ObteVel.Interfaces
{
    interface IOutput
    {
        void Write(StreamWriter streamOutput, int numberOfDecimalPlaces);
    }
}
