// A stand-in for BruTile's WMTS parser, for running this plug-in here: reads WMTS 1.0 capabilities
// into one tile source per layer, tile matrix set and format, with what the plug-in needs to pick a
// level for a view and to build each tile's URL.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Xml.Linq;

namespace BruTile
{
    public interface ITileSource
    {
        /// <summary>The layer's identifier.</summary>
        string Name { get; }
        ITileSchema Schema { get; }
    }

    public interface ITileSchema
    {
        string Name { get; }
        string Srs { get; }
        string Format { get; }
        Extent Extent { get; }
        /// <summary>The tile matrices by level.</summary>
        IDictionary<int, Resolution> Resolutions { get; }
    }

    public struct Resolution
    {
        public Resolution(int level, double unitsPerPixel, int tileWidth = 256, int tileHeight = 256, double left = 0, double top = 0,
            long matrixWidth = 0, long matrixHeight = 0)
        {
            Level = level; UnitsPerPixel = unitsPerPixel; TileWidth = tileWidth; TileHeight = tileHeight; Left = left; Top = top;
            MatrixWidth = matrixWidth; MatrixHeight = matrixHeight;
        }

        public int Level { get; }
        /// <summary>CRS units per pixel: ScaleDenominator * 0.00028 / meters per unit.</summary>
        public double UnitsPerPixel { get; }
        public double Left { get; }
        public double Top { get; }
        public int TileWidth { get; }
        public int TileHeight { get; }
        public long MatrixWidth { get; }
        public long MatrixHeight { get; }
    }

    public struct TileIndex
    {
        public TileIndex(int col, int row, int level) { Col = col; Row = row; Level = level; }
        public int Col { get; }
        public int Row { get; }
        public int Level { get; }
    }

    public class TileInfo
    {
        public TileIndex Index { get; set; }
    }

    public class Extent
    {
        public Extent(double minX, double minY, double maxX, double maxY) { MinX = minX; MinY = minY; MaxX = maxX; MaxY = maxY; }
        public double MinX { get; }
        public double MinY { get; }
        public double MaxX { get; }
        public double MaxY { get; }
    }
}

namespace BruTile.Web
{
    public class HttpTileSource : ITileSource
    {
        readonly string _style, _template, _kvpUrl;

        public HttpTileSource(string name, string style, Wmts.WmtsTileSchema schema, string template, string kvpUrl)
        {
            Name = name; _style = style; Schema = schema; _template = template; _kvpUrl = kvpUrl;
        }

        public string Name { get; }
        public ITileSchema Schema { get; }

        public Uri GetUri(TileInfo tileInfo)
        {
            var matrix = ((Wmts.WmtsTileSchema)Schema).MatrixIds[tileInfo.Index.Level];
            var row = tileInfo.Index.Row;
            var col = tileInfo.Index.Col;
            if (_template != null)
                return new Uri(_template.Replace("{TileMatrixSet}", Schema.Name).Replace("{TileMatrix}", matrix)
                    .Replace("{TileRow}", row.ToString()).Replace("{TileCol}", col.ToString()).Replace("{Style}", _style));
            var separator = _kvpUrl.EndsWith("?") || _kvpUrl.EndsWith("&") ? "" : _kvpUrl.Contains("?") ? "&" : "?";
            return new Uri(_kvpUrl + separator + "SERVICE=WMTS&REQUEST=GetTile&VERSION=1.0.0&LAYER=" + Uri.EscapeDataString(Name)
                + "&STYLE=" + Uri.EscapeDataString(_style) + "&TILEMATRIXSET=" + Uri.EscapeDataString(Schema.Name)
                + "&TILEMATRIX=" + Uri.EscapeDataString(matrix) + "&TILEROW=" + row + "&TILECOL=" + col
                + "&FORMAT=" + Uri.EscapeDataString(Schema.Format));
        }
    }
}

namespace BruTile.Wmts
{
    /// <summary>Natural: coordinates are read as written, first X then Y.</summary>
    public enum BoundingBoxAxisOrderInterpretation { Natural }

    public class WmtsTileSchema : ITileSchema
    {
        /// <summary>The tile matrix set's identifier.</summary>
        public string Name { get; set; }
        /// <summary>The set's SupportedCRS as written, e.g. urn:ogc:def:crs:EPSG::25830.</summary>
        public string Srs { get; set; }
        public string Format { get; set; }
        public Extent Extent { get; set; }
        /// <summary>The set's tile matrices in document order (usually coarsest first), levels from 0.</summary>
        public IDictionary<int, Resolution> Resolutions { get; } = new Dictionary<int, Resolution>();
        /// <summary>Each level's tile matrix identifier, for tile requests.</summary>
        internal List<string> MatrixIds { get; } = new List<string>();
    }

    public static class WmtsParser
    {
        static readonly XNamespace W = "http://www.opengis.net/wmts/1.0", O = "http://www.opengis.net/ows/1.1", XLink = "http://www.w3.org/1999/xlink";

        /// <summary>
        /// This stub ignores axisOrder and always reads every corner and box as X then Y. BruTile's
        /// parser uses the argument to choose how bounding box coordinates are read.
        /// </summary>
        public static IEnumerable<ITileSource> Parse(Stream source, BoundingBoxAxisOrderInterpretation axisOrder)
        {
            var root = XDocument.Load(source).Root;
            var kvpUrl = root.Descendants(O + "Operation").Where(o => (string)o.Attribute("name") == "GetTile")
                .Descendants(O + "Get").Where(g => !g.Descendants(O + "Value").Any() || g.Descendants(O + "Value").Any(v => v.Value == "KVP"))
                .Select(g => (string)g.Attribute(XLink + "href")).FirstOrDefault();
            var contents = root.Element(W + "Contents");
            var sets = contents.Elements(W + "TileMatrixSet").ToDictionary(s => s.Element(O + "Identifier").Value);
            var sources = new List<ITileSource>();
            foreach (var layer in contents.Elements(W + "Layer"))
            {
                var name = layer.Element(O + "Identifier").Value;
                var styles = layer.Elements(W + "Style");
                var style = styles.FirstOrDefault(s => (string)s.Attribute("isDefault") == "true") ?? styles.FirstOrDefault();
                var styleName = style == null ? "default" : style.Element(O + "Identifier").Value;
                foreach (var link in layer.Elements(W + "TileMatrixSetLink"))
                    foreach (var format in layer.Elements(W + "Format").Select(f => f.Value))
                    {
                        var template = layer.Elements(W + "ResourceURL")
                            .Where(r => (string)r.Attribute("resourceType") == "tile" && (string)r.Attribute("format") == format)
                            .Select(r => (string)r.Attribute("template")).FirstOrDefault();
                        var schema = ReadSchema(sets[link.Element(W + "TileMatrixSet").Value], layer, format);
                        sources.Add(new Web.HttpTileSource(name, styleName, schema, template, kvpUrl));
                    }
            }
            return sources;
        }

        static WmtsTileSchema ReadSchema(XElement set, XElement layer, string format)
        {
            var schema = new WmtsTileSchema { Name = set.Element(O + "Identifier").Value, Srs = set.Element(O + "SupportedCRS").Value.Trim(), Format = format };
            var code = schema.Srs.Substring(schema.Srs.LastIndexOf(':') + 1);
            // Degrees: the length of one degree on the equator of WGS 84; otherwise meters.
            var metersPerUnit = code == "4326" || code == "4258" || code == "CRS84" ? 2 * Math.PI * 6378137 / 360 : 1;
            foreach (var m in set.Elements(W + "TileMatrix"))
            {
                var topLeft = Numbers(m.Element(W + "TopLeftCorner").Value);
                var scale = Number(m.Element(W + "ScaleDenominator").Value);
                var level = schema.MatrixIds.Count;
                schema.MatrixIds.Add(m.Element(O + "Identifier").Value);
                schema.Resolutions.Add(level, new Resolution(level, scale * 0.00028 / metersPerUnit,
                    (int)Number(m.Element(W + "TileWidth").Value), (int)Number(m.Element(W + "TileHeight").Value), topLeft[0], topLeft[1],
                    (long)Number(m.Element(W + "MatrixWidth").Value), (long)Number(m.Element(W + "MatrixHeight").Value)));
            }
            // The layer's own box in the set's CRS, else the set's box, else the coarsest matrix's cover.
            var box = layer.Elements(O + "BoundingBox").FirstOrDefault(b => ((string)b.Attribute("crs") ?? "").Trim() == schema.Srs) ?? set.Element(O + "BoundingBox");
            if (box != null)
            {
                var lower = Numbers(box.Element(O + "LowerCorner").Value);
                var upper = Numbers(box.Element(O + "UpperCorner").Value);
                schema.Extent = new Extent(lower[0], lower[1], upper[0], upper[1]);
            }
            else
            {
                var m = schema.Resolutions[0];
                schema.Extent = new Extent(m.Left, m.Top - m.MatrixHeight * m.TileHeight * m.UnitsPerPixel, m.Left + m.MatrixWidth * m.TileWidth * m.UnitsPerPixel, m.Top);
            }
            return schema;
        }

        static double Number(string text) => double.Parse(text.Trim(), CultureInfo.InvariantCulture);

        static double[] Numbers(string text) => text.Split((char[])null, StringSplitOptions.RemoveEmptyEntries).Select(Number).ToArray();
    }
}
