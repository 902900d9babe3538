using System;

namespace OgcConnector
{
    /// <summary>
    /// This class is used to get the Scale Hint values. These values indicates the map scale where data are to be used.
    /// </summary>
    public class ScaleHint
    {
        /// <summary>Minimum scale value. If there is no minimum value, its value will be -1.</summary>
        public double min = -1;
        /// <summary>Maximum scale value. If there is no maximum value, its value will be -1.</summary>
        public double max = -1;

        /// <summary>Read the XML ScaleHint node.</summary>
        /// <param name="reader">For read the response XML stream.</param>
        public static ScaleHint ReadFrom(OgcXmlReader reader)
        {
            // Both bounds start at -1. An attribute that is absent, empty or not numeric leaves -1 in
            // place, so -1 means "no limit given".
            ScaleHint scaleHint = new ScaleHint();

            try
            {
                if (reader.HasAttributes)
                {
                    while (reader.MoveToNextAttribute())
                    {
                        string value = reader.ReadContentAsString();

                        // Bad values are skipped instead of rejected. Attribute names other than min
                        // and max are ignored.
                        if (value.Length > 0 && Utils.IsNumeric(value))
                        {
                            switch (reader.Name)
                            {
                                case "min":
                                    scaleHint.min = Utils.PunComa(value);
                                    break;
                                case "max":
                                    scaleHint.max = Utils.PunComa(value);
                                    break;
                                default:
                                    break;
                            }
                        }
                    }
                    // Return the reader to the element so the caller goes on from the ScaleHint node
                    // and not from its last attribute.
                    reader.MoveToElement();
                }

                return scaleHint;
            }
            catch
            {
                // Any failure while reading comes out as ArgumentException. The inner exception is not
                // kept.
                throw new ArgumentException("Invalid ScaleHint provided.");
            }
        }
    }
}
