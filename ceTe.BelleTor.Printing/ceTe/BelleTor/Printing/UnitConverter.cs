using System;

namespace ceTe.BelleTor.Printing
{
    /// <summary>
    /// This is a helper class for those who want to convert units (points,inches or mm) 
    /// programmatically.
    /// </summary>
    public class UnitConverter
    {
        private UnitConverter() { }

        /// <summary>
        /// A helper function to convert points to inches.
        /// </summary>
        public static Double PointsToInches(Double size)
        {
            // 72 points per inch.
            return size / 72.0;
        }
        /// <summary>
        /// A helper function to convert points to millimeters.
        /// </summary>
        public static Double PointsToMillimeters(Double size)
        {
            // 72 points divided by 25.4 mm per inch gives about 2.8346 points per mm. For example,
            // 595.28 points is about 210 mm.
            return size / 2.8346456692913384;
        }

        /// <summary>
        /// A helper function to convert inches to points.
        /// </summary>
        public static Double InchesToPoints(Double size)
        {
            return size * 72.0;
        }
        /// <summary>
        /// A helper function to convert millimeters to 
        /// points.
        /// </summary>
        public static Double MillimetersToPoints(Double size)
        {
            return size * 2.8346456692913384;
        }
    }
}
