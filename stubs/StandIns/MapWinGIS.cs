// Stand-in for MapWinGIS, the ActiveX GIS component, and AxMapWinGIS.AxMap, its map control (neither can be had here).
// Only the members LorvoBex calls. Shapefiles (.shp, .dbf, .prj) are read through NetTopologySuite.IO.Esri.Shapefile,
// parts and points in file order; AxMap.SnapShot is a renderer and gives a blank image georeferenced to the extents.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;
using NetTopologySuite.Geometries;
using Esri = NetTopologySuite.IO.Esri;

namespace MapWinGIS
{
    public enum ShpfileType
    {
        SHP_NULLSHAPE = 0, SHP_POINT = 1, SHP_POLYLINE = 3, SHP_POLYGON = 5, SHP_MULTIPOINT = 8,
        SHP_POINTZ = 11, SHP_POLYLINEZ = 13, SHP_POLYGONZ = 15, SHP_MULTIPOINTZ = 18,
        SHP_POINTM = 21, SHP_POLYLINEM = 23, SHP_POLYGONM = 25, SHP_MULTIPOINTM = 28
    }
    public enum FieldType { STRING_FIELD, INTEGER_FIELD, DOUBLE_FIELD }
    public enum SelectMode { INTERSECTION, INCLUSION }
    public enum ImageType { BITMAP_FILE, GIF_FILE, USE_FILE_EXTENSION, JPEG_FILE }
    public enum tkPointType { ptSquare, ptCircle, ptUserDefined }

    public interface IPoint { double x { get; set; } double y { get; set; } double Z { get; set; } }
    public class Point : IPoint { public double x { get; set; } public double y { get; set; } public double Z { get; set; } }
    public class PointClass : Point { }

    public interface IField { string Name { get; set; } FieldType Type { get; set; } }
    public class Field : IField { public string Name { get; set; } public FieldType Type { get; set; } }

    public class Extents
    {
        public double xMin { get; private set; }
        public double yMin { get; private set; }
        public double zMin { get; private set; }
        public double xMax { get; private set; }
        public double yMax { get; private set; }
        public double zMax { get; private set; }
        public void SetBounds(double xMin, double yMin, double zMin, double xMax, double yMax, double zMax)
        {
            this.xMin = xMin; this.yMin = yMin; this.zMin = zMin; this.xMax = xMax; this.yMax = yMax; this.zMax = zMax;
        }
        public void GetBounds(out double xMin, out double yMin, out double zMin, out double xMax, out double yMax, out double zMax)
        {
            xMin = this.xMin; yMin = this.yMin; zMin = this.zMin; xMax = this.xMax; yMax = this.yMax; zMax = this.zMax;
        }
    }
    public class ExtentsClass : Extents { }

    public interface IShape { int numPoints { get; } int NumParts { get; } Extents Extents { get; } }
    public class Shape : IShape
    {
        internal readonly List<Point> Points = new List<Point>();
        internal readonly List<int> Parts = new List<int>();
        public int numPoints => Points.Count;
        public int NumParts => Parts.Count;
        public MapWinGIS.Point Point(int i) => Points[i];
        /// <summary>
        /// An index out of range throws here, where MapWinGIS returns null and sets an error code.
        /// </summary>
        public MapWinGIS.Point get_Point(int i) => Points[i];
        public int Part(int i) => Parts[i];
        public int get_Part(int i) => Parts[i];
        public Extents Extents
        {
            get
            {
                var e = new Extents();
                if (Points.Count > 0)
                    e.SetBounds(Points.Min(p => p.x), Points.Min(p => p.y), Points.Min(p => p.Z), Points.Max(p => p.x), Points.Max(p => p.y), Points.Max(p => p.Z));
                return e;
            }
        }
    }

    public class ShapefileColorScheme { }

    public class Shapefile
    {
        private readonly List<Shape> shapes = new List<Shape>();
        private readonly List<Field> fields = new List<Field>();
        private readonly List<object[]> rows = new List<object[]>();

        public string Filename { get; private set; } = "";
        public ShpfileType ShapefileType { get; private set; }
        /// <summary>The .prj text beside the shapefile, or "" without one.</summary>
        public string Projection { get; set; } = "";
        public int NumShapes => shapes.Count;
        public int NumFields => fields.Count;

        /// <summary>
        /// Returns true whenever it returns, and a missing or unreadable file throws from the
        /// reader instead, unlike MapWinGIS, which returns false and sets an error code; cBack is
        /// ignored.
        /// </summary>
        public bool Open(string ShapefileName, object cBack = null)
        {
            Filename = ShapefileName;
            using (var reader = Esri.Shapefile.OpenRead(ShapefileName))
            {
                ShapefileType = (ShpfileType)(int)reader.ShapeType;
                foreach (var f in reader.Fields)
                    fields.Add(new Field
                    {
                        Name = f.Name,
                        Type = f.FieldType == Esri.Dbf.DbfType.Character ? FieldType.STRING_FIELD
                            : f.NumericScale > 0 || f.FieldType == Esri.Dbf.DbfType.Float ? FieldType.DOUBLE_FIELD
                            : f.FieldType == Esri.Dbf.DbfType.Numeric ? FieldType.INTEGER_FIELD : FieldType.STRING_FIELD
                    });
                while (reader.Read())
                {
                    shapes.Add(ToShape(reader.Geometry));
                    rows.Add(reader.Fields.Select(f => f.Value).ToArray());
                }
            }
            string prj = Path.ChangeExtension(ShapefileName, ".prj");
            Projection = File.Exists(prj) ? File.ReadAllText(prj) : "";
            return true;
        }

        private static Shape ToShape(Geometry g)
        {
            var s = new Shape();
            if (g == null || g.IsEmpty) return s;
            if (g is NetTopologySuite.Geometries.Point || g is MultiPoint)
            {
                AddCoordinates(s, g.Coordinates, false);
                return s;
            }
            for (int i = 0; i < g.NumGeometries; i++)
            {
                var part = g.GetGeometryN(i);
                if (part is Polygon poly)
                {
                    AddCoordinates(s, poly.ExteriorRing.Coordinates, true);
                    foreach (var hole in poly.InteriorRings) AddCoordinates(s, hole.Coordinates, true);
                }
                else AddCoordinates(s, part.Coordinates, true);
            }
            return s;
        }

        private static void AddCoordinates(Shape s, Coordinate[] coords, bool isPart)
        {
            if (isPart) s.Parts.Add(s.Points.Count);
            foreach (var c in coords)
                s.Points.Add(new PointClass { x = c.X, y = c.Y, Z = double.IsNaN(c.Z) ? 0 : c.Z });
        }

        /// <summary>
        /// An index out of range throws here, where MapWinGIS returns null and sets an error code.
        /// </summary>
        public MapWinGIS.Shape Shape(int ShapeIndex) => shapes[ShapeIndex];
        public MapWinGIS.Field Field(int FieldIndex) => fields[FieldIndex];
        public object CellValue(int FieldIndex, int ShapeIndex) => rows[ShapeIndex][FieldIndex];

        /// <summary>INCLUSION takes shapes wholly inside the box, INTERSECTION shapes whose extents touch it.</summary>
        public bool SelectShapes(Extents BoundBox, double Tolerance, SelectMode SelectMode, ref object Result)
        {
            var found = new List<int>();
            for (int i = 0; i < shapes.Count; i++)
            {
                if (shapes[i].numPoints == 0) continue;
                var e = shapes[i].Extents;
                bool inside = e.xMin >= BoundBox.xMin - Tolerance && e.xMax <= BoundBox.xMax + Tolerance && e.yMin >= BoundBox.yMin - Tolerance && e.yMax <= BoundBox.yMax + Tolerance;
                bool touches = e.xMax >= BoundBox.xMin - Tolerance && e.xMin <= BoundBox.xMax + Tolerance && e.yMax >= BoundBox.yMin - Tolerance && e.yMin <= BoundBox.yMax + Tolerance;
                if (SelectMode == SelectMode.INCLUSION ? inside : touches) found.Add(i);
            }
            Result = found.ToArray();
            return found.Count > 0;
        }

        /// <summary>
        /// Both do nothing and return true, unlike MapWinGIS, which switches the attribute table
        /// into and out of edit mode and can fail.
        /// </summary>
        public bool StartEditingTable(object cBack = null) => true;
        public bool StopEditingTable(bool ApplyChanges = true, object cBack = null) => true;
    }

    /// <summary>An image in memory with its georeference: cell sizes and the centre of the lower-left cell.</summary>
    public class Image
    {
        internal Bitmap Picture;
        public double dX { get; set; } = 1;
        public double dY { get; set; } = 1;
        public double XllCenter { get; set; }
        public double YllCenter { get; set; }
        public int Width => Picture?.Width ?? 0;
        public int Height => Picture?.Height ?? 0;
        public uint TransparencyColor { get; set; }
        public string Filename { get; private set; } = "";

        /// <summary>
        /// Returns true whenever it returns, and an image that cannot be read throws, unlike
        /// MapWinGIS, which returns false; FileType, InRam and cBack are ignored.
        /// </summary>
        public bool Open(string ImageFileName, ImageType FileType = ImageType.USE_FILE_EXTENSION, bool InRam = false, object cBack = null)
        {
            string file = LocalPath(ImageFileName);
            using (var b = new Bitmap(file)) Picture = new Bitmap(b);
            Filename = ImageFileName;
            // The world file is name.jpgw or name.jgw: six lines, the last two the upper-left cell centre.
            string ext = Path.GetExtension(file);
            string world = file + "w";
            if (!File.Exists(world) && ext.Length == 4) world = Path.ChangeExtension(file, ext.Substring(0, 2) + ext[3] + "w");
            if (File.Exists(world))
            {
                var v = File.ReadAllLines(world).Take(6).Select(l => double.Parse(l, System.Globalization.CultureInfo.InvariantCulture)).ToArray();
                dX = v[0]; dY = Math.Abs(v[3]); XllCenter = v[4]; YllCenter = v[5] - (Height - 1) * dY;
            }
            return true;
        }

        /// <summary>
        /// WriteWorldFile is ignored, so no world file is written, unlike MapWinGIS, which writes
        /// one beside the image when it is true.
        /// </summary>
        public bool Save(string ImageFileName, bool WriteWorldFile = false, ImageType FileType = ImageType.USE_FILE_EXTENSION, object cBack = null)
        {
            string ext = Path.GetExtension(ImageFileName).ToLowerInvariant();
            ImageFormat format = FileType == ImageType.GIF_FILE || ext == ".gif" ? ImageFormat.Gif
                : FileType == ImageType.JPEG_FILE || ext == ".jpg" || ext == ".jpeg" ? ImageFormat.Jpeg : ImageFormat.Bmp;
            Picture.Save(LocalPath(ImageFileName), format);
            return true;
        }

        public void Close() { Picture?.Dispose(); Picture = null; }

        /// <summary>MapWinGIS took Windows paths; System.Drawing here reads a backslash as part of a file name.</summary>
        internal static string LocalPath(string path) => path.Replace('\\', Path.DirectorySeparatorChar);
    }
}

namespace AxMapWinGIS
{
    /// <summary>The map control: holds the view extents; SnapShot draws nothing and only georeferences.</summary>
    public class AxMap : System.Windows.Forms.Control
    {
        public MapWinGIS.Extents Extents { get; set; } = new MapWinGIS.Extents();

        public MapWinGIS.Image SnapShot(MapWinGIS.Extents BoundBox)
        {
            int w = Math.Max(Width, 1), h = Math.Max(Height, 1);
            var bmp = new Bitmap(w, h);
            using (var g = Graphics.FromImage(bmp)) g.Clear(Color.White);
            double dx = (BoundBox.xMax - BoundBox.xMin) / w, dy = (BoundBox.yMax - BoundBox.yMin) / h;
            return new MapWinGIS.Image { Picture = bmp, dX = dx, dY = dy, XllCenter = BoundBox.xMin + dx / 2, YllCenter = BoundBox.yMin + dy / 2 };
        }
    }
}
