using System;
using System.Collections.Generic;
using System.Text;
using OgcConnector.Exceptions;
using OgcConnector.Capabilities;

namespace OgcConnector
{
    /// <summary>
    /// WMS GetMap request. ToUrlEncodedString validates its fields and builds the query.
    /// </summary>
    public class OgcMapRequest : OgcRequest
    {
        public int Width;
        public int Height;
        /// <summary>
        /// GetMap compares the response content type to this value exactly.
        /// </summary>
        public string Format = "image/jpeg";
        /// <summary>
        /// The default box is all NaN, so ToUrlEncodedString rejects it until coordinates are set.
        /// </summary>
        public BoundingBox BoundingBox = new BoundingBox();
        public bool Transparent;
        public List<string> Layers = new List<string>();
        public List<string> Styles = new List<string>();

        #region Constructors
        /// <summary>
        /// Initialises a new instance of the OgcMapRequest class.
        /// </summary>
        public OgcMapRequest()
        {
            ServiceType = ServiceType.WMS;
            OperationName = OperationName.GetMap;
        }

        /// <summary>
        /// Initialises a new instance of the OgcMapRequest class.
        /// </summary>
        /// <param name="width">The width of the map in pixels.</param>
        /// <param name="height">The height of the map in pixels.</param>
        /// <param name="boundingBox">The bounding box for the map in the map's CRS.</param>
        public OgcMapRequest(int width, int height, BoundingBox boundingBox)
            : this()
        {
            Width = width;
            Height = height;
            // The box is kept by reference, so later changes by the caller show up in the request.
            // The same holds for the layer and style lists below.
            BoundingBox = boundingBox;
        }

        /// <summary>
        /// Initialises a new instance of the OgcMapRequest class.
        /// </summary>
        /// <param name="width">The width of the map in pixels.</param>
        /// <param name="height">The height of the map in pixels.</param>
        /// <param name="boundingBox">The bounding box for the map in the map's CRS.</param>
        /// <param name="format">The MIME type of the map to create, e.g. image/jpeg.</param>
        public OgcMapRequest(int width, int height, BoundingBox boundingBox, string format)
            : this(width, height, boundingBox)
        {
            Format = format;
        }

        /// <summary>
        /// Initialises a new instance of the OgcMapRequest class.
        /// </summary>
        /// <param name="width">The width of the map in pixels.</param>
        /// <param name="height">The height of the map in pixels.</param>
        /// <param name="boundingBox">The bounding box for the map in the map's CRS.</param>
        /// <param name="layers">The layers to request.</param>
        public OgcMapRequest(int width, int height, BoundingBox boundingBox, List<string> layers)
            : this(width, height, boundingBox)
        {
            Layers = layers;
        }

        /// <summary>
        /// Initialises a new instance of the OgcMapRequest class.
        /// </summary>
        /// <param name="width">The width of the map in pixels.</param>
        /// <param name="height">The height of the map in pixels.</param>
        /// <param name="boundingBox">The bounding box for the map in the map's CRS.</param>
        /// <param name="layers">The layers to request.</param>
        /// <param name="format">The MIME type of the map to create, e.g. image/jpeg.</param>
        public OgcMapRequest(int width, int height, BoundingBox boundingBox, List<string> layers, string format)
            : this(width, height, boundingBox, layers)
        {
            Format = format;
        }

        /// <summary>
        /// Initialises a new instance of the OgcMapRequest class.
        /// </summary>
        /// <param name="width">The width of the map in pixels.</param>
        /// <param name="height">The height of the map in pixels.</param>
        /// <param name="boundingBox">The bounding box for the map in the map's CRS.</param>
        /// <param name="layers">The layers to request.</param>
        /// <param name="styles">The styles to request.</param>
        public OgcMapRequest(int width, int height, BoundingBox boundingBox, List<string> layers, List<string> styles)
            : this(width, height, boundingBox, layers)
        {
            Styles = styles;
        }

        /// <summary>
        /// Initialises a new instance of the OgcMapRequest class.
        /// </summary>
        /// <param name="width">The width of the map in pixels.</param>
        /// <param name="height">The height of the map in pixels.</param>
        /// <param name="boundingBox">The bounding box for the map in the map's CRS.</param>
        /// <param name="layers">The layers to request.</param>
        /// <param name="styles">The styles to request.</param>
        /// <param name="format">The MIME type of the map to create, e.g. image/jpeg.</param>
        public OgcMapRequest(int width, int height, BoundingBox boundingBox, List<string> layers, List<string> styles, string format)
            : this(width, height, boundingBox, layers, styles)
        {
            this.Format = format;
        }
        #endregion
        #region Properties
        /// <summary>
        /// Size in map units of one pixel.
        /// </summary>
        public double PixelSize
        {
            get
            {
                BoundingBox visibleBox = VisibleBoundingBox;

                // 0 when no visible box exists. For example, a visible width of 1000 map units
                // over 500 pixels gives 2.
                if (visibleBox == null || Width <= 0 || Height <= 0)
                    return 0;

                return visibleBox.Width / Width;
            }
        }
        /// <summary>
        /// The BoundingBox which is visible in the map image.
        /// </summary>
        public BoundingBox VisibleBoundingBox
        {
            get
            {
                // null when the box is missing or unset or the image size is below 1×1.
                if (BoundingBox == null || BoundingBox.IsNull || Width < 1 || Height < 1)
                    return null;

                // Reaspect works on a copy, so the caller's box keeps its coordinates. For
                // example, box 0,0,100,100 at 200×100 pixels gives -50,0,150,100.
                BoundingBox visibleBox = new BoundingBox(BoundingBox);

                visibleBox.Reaspect(Convert.ToDouble(Width) / Height);

                return visibleBox;
            }
        }
        #endregion

        #region Methods
        /// <summary>
        /// Adds a layer and a blank styles entry to the request.
        /// </summary>
        /// <param name="layer">The layer.</param>
        public void AddLayer(string layer)
        {
            AddLayer(layer, null);
        }

        /// <summary>
        /// Adds a layer and a style to the request.
        /// </summary>
        /// <param name="layer">The layer.</param>
        /// <param name="style">The style.</param>
        public void AddLayer(string layer, string style)
        {
            if (Layers == null)
                Layers = new List<string>();

            if (Styles == null)
                Styles = new List<string>();

            // Styles is lined up with Layers before adding, so each style stays at its layer's
            // index. Missing entries are padded with "" and extra ones dropped.
            while (Styles.Count < Layers.Count)
                Styles.Add("");

            while (Styles.Count > Layers.Count)
                Styles.RemoveAt(Styles.Count - 1);

            // A null style becomes "" so its position stays in the STYLES list. Layers a and b
            // with style x only on b give "STYLES=,x".
            if (style == null)
                style = "";

            Layers.Add(layer);
            Styles.Add(style);
        }

        /// <summary>
        /// Returns a URL-encoded string of the OgcMapRequest.
        /// </summary>
        /// <returns>The URL-encoded string.</returns>
        /// <exception cref="OgcConnectorException">The version string was null or empty, there was no bounding box provided, a Width or Height less than one was provided, the format was null or empty or there were null or no layers in the Layers collection.</exception>
        public override string ToUrlEncodedString()
        {
            // The checks run in order, and the first failing one throws.
            if (string.IsNullOrEmpty(Version))
                throw new OgcConnectorException("A value must be provided for the Version field of OgcMapRequest");

            if (BoundingBox == null || BoundingBox.IsNull)
                throw new OgcConnectorException("A valid BoundingBox must be provided for an OgcMapRequest");

            if (Width < 1)
                throw new OgcConnectorException("Width must be 1 or greater");

            if (Height < 1)
                throw new OgcConnectorException("Height must be 1 or greater");

            if (string.IsNullOrEmpty(Format))
                throw new OgcConnectorException("A value must be provided for the Format field of OgcMapRequest");

            if (Layers == null || Layers.Count == 0)
                throw new OgcConnectorException("One or more Layers must be defined in OgcMapRequest");

            StringBuilder builder = new StringBuilder();
            builder.AppendFormat(base.ToUrlEncodedString());
            string sbox="";

            // Mayor and Minor come from the Version setter. 1.1.1 writes x,y with SRS. 1.3.0
            // writes through To130String with CRS, which needs BoundingBox.SRS to be set.
            if (Mayor <= 1 && Minor < 3) //--Version anterior a la 1.3.0
                sbox = VisibleBoundingBox.ToString();
            else
                sbox = VisibleBoundingBox.To130String();
            
            builder.AppendFormat("&BBOX={0}", sbox);
            
            // The SRS or CRS parameter is left out when the box has no SRS.
            if (!string.IsNullOrEmpty(BoundingBox.SRS))
            {
                    if (Mayor <= 1 && Minor < 3) //--Version anterior a la 1.3.0
                        builder.AppendFormat("&SRS={0}", BoundingBox.SRS);
                    else
                        builder.AppendFormat("&CRS={0}", BoundingBox.SRS);
            }

            builder.AppendFormat("&WIDTH={0}", Width);
            builder.AppendFormat("&HEIGHT={0}", Height);
            // Format and layer names are appended as given, without encoding.
            builder.AppendFormat("&FORMAT={0}", Format);
            if (Transparent)
                builder.Append("&TRANSPARENT=TRUE");
            builder.AppendFormat("&LAYERS={0}", string.Join(",", Layers.ToArray()));

            // The array is sized to Layers. A shorter Styles leaves null entries, which Join
            // writes as empty: 3 layers with style "s" give "STYLES=s,,". Styles longer than
            // Layers makes CopyTo throw.
            string[] styles = new string[Layers.Count];
            if (Styles != null && Styles.Count > 0)
                Styles.ToArray().CopyTo(styles, 0);

            builder.AppendFormat("&STYLES={0}", string.Join(",", styles));

            return builder.ToString();
        }
        #endregion
    }
}
