// Stand-in for MapWinGeoProc, MapWindow's geoprocessing library (not to be had here): only the members LorvoBex calls.
// Reprojection is done by the NuGet package ProjNET, from WKT as .prj files hold it or from the proj4 strings the code uses.
using System;
using System.Text.RegularExpressions;
using ProjNet.CoordinateSystems;
using ProjNet.CoordinateSystems.Transformations;

namespace MapWinGeoProc
{
    public static class SpatialReference
    {
        public static bool ProjectPoint(ref double x, ref double y, string sourceProjection, string destProjection)
        {
            var transform = new CoordinateTransformationFactory().CreateFromCoordinateSystems(Parse(sourceProjection), Parse(destProjection));
            transform.MathTransform.Transform(ref x, ref y);
            return true;
        }

        /// <summary>WKT, "+proj=longlat" (WGS84) or "+proj=utm +zone=N [+south]" (WGS84 UTM).</summary>
        private static CoordinateSystem Parse(string projection)
        {
            string p = projection.Trim();
            if (!p.StartsWith("+"))
                return new CoordinateSystemFactory().CreateFromWkt(p);
            if (p.Contains("+proj=longlat"))
                return GeographicCoordinateSystem.WGS84;
            var zone = Regex.Match(p, @"\+proj=utm\s+\+zone=(\d+)");
            if (zone.Success)
                return ProjectedCoordinateSystem.WGS84_UTM(int.Parse(zone.Groups[1].Value), !p.Contains("+south"));
            throw new ArgumentException("Unsupported projection: " + projection);
        }
    }

    public class PartBounds
    {
        public int begPoint;
        public int endPoint;
    }

    public static class Utils
    {
        /// <summary>Area-weighted centroid of all the shape's rings; the mean of the points when the area is zero.</summary>
        public static MapWinGIS.Point Centroid(MapWinGIS.Shape shape)
        {
            double a = 0, cx = 0, cy = 0, sx = 0, sy = 0;
            int n = shape.numPoints;
            for (int part = 0; part < Math.Max(shape.NumParts, 1); part++)
            {
                var b = GetPartBounds(shape, part);
                for (int i = b.begPoint; i < b.endPoint; i++)
                {
                    MapWinGIS.Point p = shape.Point(i), q = shape.Point(i + 1);
                    double cross = p.x * q.y - q.x * p.y;
                    a += cross; cx += (p.x + q.x) * cross; cy += (p.y + q.y) * cross;
                }
            }
            for (int i = 0; i < n; i++) { sx += shape.Point(i).x; sy += shape.Point(i).y; }
            if (Math.Abs(a) < 1e-12)
                return new MapWinGIS.PointClass { x = sx / n, y = sy / n };
            return new MapWinGIS.PointClass { x = cx / (3 * a), y = cy / (3 * a) };
        }

        /// <summary>First and last point index of a part.</summary>
        public static PartBounds GetPartBounds(MapWinGIS.Shape shape, int part)
        {
            int beg = shape.NumParts == 0 ? 0 : shape.Part(part);
            int end = part + 1 < shape.NumParts ? shape.Part(part + 1) - 1 : shape.numPoints - 1;
            return new PartBounds { begPoint = beg, endPoint = end };
        }
    }
}
