using System.Globalization;

namespace OgcConnector
{
    /// <summary>
    /// Number reading that accepts either a point or a comma as decimal separator.
    /// </summary>
    public static class Utils
    {
        public static bool IsNumeric(string value)
        {
            double number;
            return value != null && double.TryParse(value.Trim().Replace(",", "."), NumberStyles.Float, CultureInfo.InvariantCulture, out number);
        }

        /// <summary>
        /// "1.5" and "1,5" both give 1.5 whatever the current culture; text that is not a number
        /// gives 0.
        /// </summary>
        public static double PunComa(string value)
        {
            if (!IsNumeric(value))
                return 0;
            return double.Parse(value.Trim().Replace(",", "."), NumberStyles.Float, CultureInfo.InvariantCulture);
        }
    }
}
