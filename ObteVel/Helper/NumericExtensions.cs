/*
 * Converts degrees to radians, so 180 becomes π.
 */
using System;

namespace ObteVel.Helper
{
    public static class NumericExtensions
    {
        public static double ToRadians(this double val)
        {
            return (Math.PI / 180) * val;
        }      
    }
}
