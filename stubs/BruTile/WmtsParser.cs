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
        Wmts.WmtsTileSchema Schema { get; }
        /// <summary>URL of the tile at (col, row) of Schema.Matrices[level].</summary>
        string GetUrl(int level, long col, long row);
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

namespace BruTile.Wmts
{
    /// <summary>Natural: coordinates are read as written, first X then Y.</summary>
    public enum BoundingBoxAxisOrderInterpretation { Natural }

    public class WmtsTileMatrix
    {
        public string Identifier;
        public double ScaleDenominator;
        /// <summary>CRS units per pixel: ScaleDenominator * 0.00028 / meters per unit.</summary>
        public double Resolution;
        public double Left, Top;
        public int TileWidth, TileHeight;
        public long MatrixWidth, MatrixHeight;
    }

    public class WmtsTileSchema
    {
        /// <summary>The tile matrix set's identifier.</summary>
        public string Name { get; set; }
        /// <summary>The set's SupportedCRS as written, e.g. urn:ogc:def:crs:EPSG::25830.</summary>
        public string Srs { get; set; }
        public string Format { get; set; }
        public Extent Extent { get; set; }
        /// <summary>The set's tile matrices in document order (usually coarsest first); a level is an index here.</summary>
        public List<WmtsTileMatrix> Matrices { get; } = new List<WmtsTileMatrix>();
    }

    public class WmtsTileSource : ITileSource
    {
        readonly string _style, _template, _kvpUrl;

        public WmtsTileSource(string name, string style, WmtsTileSchema schema, string template, string kvpUrl)
        {
            Name = name; _style = style; Schema = schema; _template = template; _kvpUrl = kvpUrl;
        }

        public string Name { get; }
        public WmtsTileSchema Schema { get; }

        public string GetUrl(int level, long col, long row)
        {
            var matrix = Schema.Matrices[level].Identifier;
            if (_template != null)
                return _template.Replace("{TileMatrixSet}", Schema.Name).Replace("{TileMatrix}", matrix)
                    .Replace("{TileRow}", row.ToString()).Replace("{TileCol}", col.ToString()).Replace("{Style}", _style);
            var separator = _kvpUrl.EndsWith("?") || _kvpUrl.EndsWith("&") ? "" : _kvpUrl.Contains("?") ? "&" : "?";
            return _kvpUrl + separator + "SERVICE=WMTS&REQUEST=GetTile&VERSION=1.0.0&LAYER=" + Uri.EscapeDataString(Name)
                + "&STYLE=" + Uri.EscapeDataString(_style) + "&TILEMATRIXSET=" + Uri.EscapeDataString(Schema.Name)
                + "&TILEMATRIX=" + Uri.EscapeDataString(matrix) + "&TILEROW=" + row + "&TILECOL=" + col
                + "&FORMAT=" + Uri.EscapeDataString(Schema.Format);
        }
    }

    public static class WmtsParser
    {
        static readonly XNamespace W = "http://www.opengis.net/wmts/1.0", O = "http://www.opengis.net/ows/1.1", XLink = "http://www.w3.org/1999/xlink";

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
                        sources.Add(new WmtsTileSource(name, styleName, schema, template, kvpUrl));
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
                schema.Matrices.Add(new WmtsTileMatrix
                {
                    Identifier = m.Element(O + "Identifier").Value, ScaleDenominator = scale, Resolution = scale * 0.00028 / metersPerUnit,
                    Left = topLeft[0], Top = topLeft[1],
                    TileWidth = (int)Number(m.Element(W + "TileWidth").Value), TileHeight = (int)Number(m.Element(W + "TileHeight").Value),
                    MatrixWidth = (long)Number(m.Element(W + "MatrixWidth").Value), MatrixHeight = (long)Number(m.Element(W + "MatrixHeight").Value)
                });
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
                var m = schema.Matrices[0];
                schema.Extent = new Extent(m.Left, m.Top - m.MatrixHeight * m.TileHeight * m.Resolution, m.Left + m.MatrixWidth * m.TileWidth * m.Resolution, m.Top);
            }
            return schema;
        }

        static double Number(string text) => double.Parse(text.Trim(), CultureInfo.InvariantCulture);

        static double[] Numbers(string text) => text.Split((char[])null, StringSplitOptions.RemoveEmptyEntries).Select(Number).ToArray();
    }
}
