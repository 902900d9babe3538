using System;
using System.Globalization;
using OgcConnector.Exceptions;
using OgcConnector;

namespace OgcConnector
{
    /// <summary>
    /// The bounding box of a Layer.
    /// </summary>
    public class BoundingBox
    {
        #region Variables & Constants
        public string SRS = null;

        /// <summary>
        /// The name of the XML element associated with this object.
        /// </summary>
        public const string XmlName = "BoundingBox";
        /// <summary>
        /// NaN marks an unset coordinate. IsNull stays true while any one of the four is NaN.
        /// </summary>
        public double MinX = double.NaN;
        public double MinY = double.NaN;
        public double MaxX = double.NaN;
        public double MaxY = double.NaN;
        #endregion
        #region Public methods
        #region Serialisation

        /// <summary>
        /// Reads a BoundingBox element from an XML stream.
        /// </summary>
        /// <param name="reader">The stream to read.</param>
        /// <returns>The BoundingBox object.</returns>
        public static BoundingBox ReadFrom(OgcXmlReader reader)
        {
            return ReadFrom(reader, new BoundingBox(), XmlName);
        }

        /// <summary>
        /// Reads a bounding box element from an XML stream.
        /// </summary>
        /// <param name="reader">The stream to read.</param>
        /// <param name="boundingBox">The bounding box object to fill.</param>
        /// <param name="xmlName">The name of the element for error reporting.</param>
        /// <returns>The BoundingBox object.</returns>
        protected static BoundingBox ReadFrom(OgcXmlReader reader, BoundingBox boundingBox, string xmlName)
        {
            try
            {
                if (reader.HasAttributes)
                {
                    // This element holds geographic coordinates. Versions before 1.3 label them
                    // EPSG:4326 (e.g. 1.1.1) and later ones CRS:84 (e.g. 1.3.0). An SRS or CRS
                    // attribute read below replaces this label.
                    if (reader.Name == "LatLonBoundingBox")
                    {
                        if (reader.Mayor <= 1 && reader.Minor < 3)
                            boundingBox.SRS = "EPSG:4326";
                        else
                            boundingBox.SRS = "CRS:84";
                    }

                    while (reader.MoveToNextAttribute())
                    {
                        string value = reader.ReadContentAsString();

                        // Empty values leave the field unchanged, so a coordinate given as ""
                        // stays NaN.
                        if(value.Length > 0)
                            switch (reader.Name)
                            {
                                case "minx":
                                    boundingBox.MinX = Utils.PunComa(value);
                                    break;
                                case "miny":
                                    boundingBox.MinY = Utils.PunComa(value);
                                    break;
                                case "maxx":
                                    boundingBox.MaxX = Utils.PunComa(value);
                                    break;
                                case "maxy":
                                    boundingBox.MaxY = Utils.PunComa(value);
                                    break;
                                case "SRS":
                                    boundingBox.SRS = value;
                                    break;
                                case "CRS":
                                    boundingBox.SRS = value;
                                    break;
                                default:
                                    break;
                            }
                        
                    }
                    // Return to the element so the caller's read loop continues from this node.
                    reader.MoveToElement();
                }

                
                // By this point SRS must hold "AUTHORITY:integer". "CRS:84" parses as 84. A null
                // SRS, a missing code or a non-numeric code throws, and the error is wrapped
                // below.
                String[] seg = boundingBox.SRS.Split(':');
                int proj = int.Parse(seg[1]);

                // From version 1.3, EPSG codes 4000 to 4999 are read as giving the Y value first.
                // The values are swapped so that MinX/MaxX always hold x. For example, minx=40,
                // miny=-3 becomes MinX=-3, MinY=40. To130String swaps them back when writing.
                if (reader.Mayor > 1 || reader.Minor >= 3)
                {
                    
                    
                    if (proj >= 4000 && proj < 5000 && seg[0].ToUpper() == "EPSG")
                    {
                        double t = boundingBox.MinX;
                        boundingBox.MinX = boundingBox.MinY;
                        boundingBox.MinY = t;

                        t = boundingBox.MaxX;
                        boundingBox.MaxX = boundingBox.MaxY;
                        boundingBox.MaxY = t;
                    }
                }
                
                return boundingBox;
            }
            catch (Exception ex)
            {
                // OgcConnectorException passes through as it is. Any other error is wrapped with
                // an element-name message.
                if (ex is OgcConnectorException)
                    throw ex;
                throw new OgcConnectorException(string.Format("Could not read {0} element.", xmlName), ex);
            }
        }

        #endregion


         #region Constructors
        /// <summary>
        /// Initialises a new instance of the BoundingBox class.
        /// </summary>
        public BoundingBox()
        {
        }

        /// <summary>
        /// Initialises a new instance of the BoundingBox class with the bounding box string.
        /// </summary>
        /// <param name="s">The bounding box string.</param>
        public BoundingBox(string s)
        {
            try
            {
                string[] parts = s.Split(',');
                MinX = Convert.ToDouble(parts[0].Trim(), CultureInfo.InvariantCulture);
                MinY = Convert.ToDouble(parts[1].Trim(), CultureInfo.InvariantCulture);
                MaxX = Convert.ToDouble(parts[2].Trim(), CultureInfo.InvariantCulture);
                MaxY = Convert.ToDouble(parts[3].Trim(), CultureInfo.InvariantCulture);
            }
            catch
            {
                // Too few parts or a bad number both end up here.
                throw new ArgumentException("Invalid bounding box string provided, must be four numbers separated by commas.");
            }
        }
        /// <summary>
        /// Initialises a new instance of the BoundingBox class with a bounding box string and SRS
        /// </summary>
        /// <param name="s">The bounding box string.</param>
        /// <param name="srs">The SRS value</param>
        public BoundingBox(string s, string srs) : this(s)
        {
            SRS = srs;
        }
        /// <summary>
        /// Initialised a new instance of the BoundingBox class with the specifed minimum and maximum coordinates.
        /// </summary>
        /// <param name="minx">The minimum x coordinate.</param>
        /// <param name="miny">The minimum y coordinate.</param>
        /// <param name="maxx">The maximum x coordinate.</param>
        /// <param name="maxy">The maximum y coordinate.</param>
        public BoundingBox(double minx, double miny, double maxx, double maxy)
        {
            this.MinX = minx;
            this.MinY = miny;
            this.MaxX = maxx;
            this.MaxY = maxy;
        }

        /// <summary>
        /// Initialised a new instance of the BoundingBox class with the specifed minimum and maximum coordinates and SRS.
        /// </summary>
        /// <param name="minx">The minimum x coordinate.</param>
        /// <param name="miny">The minimum y coordinate.</param>
        /// <param name="maxx">The maximum x coordinate.</param>
        /// <param name="maxy">The maximum y coordinate.</param>
        /// <param name="srs">The SRS value.</param>
        public BoundingBox(double minx, double miny, double maxx, double maxy, string srs) : this(minx, miny, maxx, maxy)
        {
            SRS = srs;
        }

        /// <summary>
        /// Initialised a new instance of the BoundingBox class with the values of another BoundingBox.
        /// </summary>
        /// <param name="box">The other BoundingBox to clone.</param>
        public BoundingBox(BoundingBox box)
            : this(box.MinX, box.MinY, box.MaxX, box.MaxY, box.SRS)
        {
        }
        #endregion

        #region Properties
        public bool IsNull
        {
            get { return double.IsNaN(MinX) || double.IsNaN(MinY) || double.IsNaN(MaxX) || double.IsNaN(MaxY); }
        }
        /// <summary>
        /// NaN while any coordinate is unset. Negative when MinY is greater than MaxY.
        /// </summary>
        public double Height
        {
            get
            {
                if (IsNull)
                    return double.NaN;
                return MaxY - MinY;
            }
        }

        /// <summary>
        /// NaN while any coordinate is unset. Negative when MinX is greater than MaxX.
        /// </summary>
        public double Width
        {
            get
            {
                if (IsNull)
                    return double.NaN;
                return MaxX - MinX;
            }
        }
        #endregion

        #region Methods
        /// <summary>
        /// Scales the bounding box to have a specified width to height ratio.
        /// </summary>
        /// <param name="newAspectRatio">The new aspect ratio.</param>
        public void Reaspect(double newAspectRatio)
        {
            double width = Width;
            double height = Height;
            double newHalfHeight;
            double newHalfWidth;
            double newCentreX;
            double newCentreY;

            // An unset box, a zero-size box or a non-positive ratio leaves the box unchanged.
            if (IsNull || width == 0 || height == 0 || newAspectRatio <= 0)
                return;

            // The box only grows. For a 20×10 box and ratio 1, the result is 20×20 about the same
            // centre.
            if (width / height > newAspectRatio)
            {
                newHalfWidth = width * 0.5;
                newHalfHeight = newHalfWidth / newAspectRatio;
            }
            else
            {
                newHalfHeight = height * 0.5;
                newHalfWidth = newHalfHeight * newAspectRatio;
            }

            newCentreX = (MinX + MaxX) * 0.5;
            newCentreY = (MinY + MaxY) * 0.5;
            
            MinX = newCentreX - newHalfWidth;
            MinY = newCentreY - newHalfHeight;
            MaxX = newCentreX + newHalfWidth;
            MaxY = newCentreY + newHalfHeight;
        }

        /// <summary>
        /// Scales the bounding box to have a specified width to height ratio.
        /// </summary>
        /// <param name="width">The numerator of the aspect ratio.</param>
        /// <param name="height">The denominator of the aspect ratio.</param>
        public void Reaspect(double width, double height)
        {
            // Written so that NaN, the size of an unset box, fails as well.
            if (!(width > 0 && height > 0))
                throw new ArgumentException("The width and height arguments must be greater than zero.");

            Reaspect(width / height);
        }

        /// <summary>
        /// Scales the bounding box to have the same width to height ratio as another bounding box.
        /// </summary>
        /// <param name="other">The other bounding box.</param>
        public void Reaspect(BoundingBox other)
        {
            Reaspect(other.Width, other.Height);
        }

        /// <summary>
        /// Scales the bounding box by resizing the width and height by a scale.
        /// </summary>
        /// <param name="scale">The scale.</param>
        public void ScaleBy(double scale)
        {
            // Resizes about the centre. With scale 2, x from 0 to 10 becomes -5 to 15. Scale 0
            // collapses the box to its centre, and a negative scale swaps min and max.
            double centreX = (MinX + MaxX) * 0.5;
            double centreY = (MinY + MaxY) * 0.5;
            double halfWidth = Width * scale * 0.5;
            double halfHeight = Height * scale * 0.5;

            MinX = centreX - halfWidth;
            MinY = centreY - halfHeight;
            MaxX = centreX + halfWidth;
            MaxY = centreY + halfHeight;
        }

        /// <summary>
        /// Returns a String representation of this BoundingBox in x,y,x,y format suitable for use as the BBOX parameter of a GetMap request.
        /// </summary>
        /// <returns>A String representation of this BoundingBox in x,y,x,y format suitable for use as the BBOX parameter of a GetMap request.</returns>
        public override string ToString()
        {
            // double.ToString uses the current culture. Commas are turned into points so that
            // "1,5" is sent as "1.5".
            return string.Format("{0},{1},{2},{3}", MinX.ToString().Replace(",", "."), MinY.ToString().Replace(",", "."), MaxX.ToString().Replace(",", "."), MaxY.ToString().Replace(",", "."));
        }

        /// <summary>
        /// Returns a String representation of this BoundingBox in y,x,y,x format suitable for use as the BBOX parameter of a GetMap request.
        /// </summary>
        /// <returns>A String representation of this BoundingBox in y,x,y,x format suitable for use as the BBOX parameter of a GetMap request.</returns>
        public string To130String()
        {
            // Same axis rule as ReadFrom. EPSG codes 4000 to 4999 are written Y first. SRS must be
            // set and hold a numeric code after the colon, or this throws.
            String[] seg = SRS.Split(':');
            int proj = int.Parse(seg[1]);
            if (proj >= 4000 && proj < 5000 && seg[0].ToUpper() == "EPSG")
                return string.Format("{0},{1},{2},{3}", MinY.ToString().Replace(",", "."), MinX.ToString().Replace(",", "."), MaxY.ToString().Replace(",", "."), MaxX.ToString().Replace(",", "."));
           return string.Format("{0},{1},{2},{3}", MinX.ToString().Replace(",", "."), MinY.ToString().Replace(",", "."), MaxX.ToString().Replace(",", "."), MaxY.ToString().Replace(",", "."));
        }

        #endregion

        #endregion
    }
}
