/*
 * Writes a two-part line shapefile with NetTopologySuite, reopens it through MapWinGIS and checks
 * how MultiGeometryPoly turns each part into a string of coordinate triples, without and then with
 * reprojection.
 */
using System.IO;
using LorvoBex.MapWinShapeHandler;
using NetTopologySuite.Features;
using NetTopologySuite.Geometries;
using NetTopologySuite.IO.Esri;
using Xunit;

public class ShapeHandlerTests
{
    [Fact]
    public void MultiGeometryPolyGivesOnePartStringReversedInMetresThenReprojected()
    {
        string path = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName() + ".shp");
        var f = new GeometryFactory();
        var lines = f.CreateMultiLineString(new[] {
            f.CreateLineString(new[] { new Coordinate(500000, 4649776), new Coordinate(500010, 4649776) }),
            f.CreateLineString(new[] { new Coordinate(0, 0.5), new Coordinate(3, 4), new Coordinate(5, 6) }) });
        Shapefile.WriteAllFeatures(new[] { new Feature(lines, new AttributesTable { { "ID", 1 } }) }, path);
        var sf = new MapWinGIS.Shapefile();
        sf.Open(path);

        var handler = new ShapeHandler();
        var parts = handler.MultiGeometryPoly(sf.Shape(0), 32.808399, false);
        // Each part's points come out in reverse order as "x,y,z " with a trailing space, and the
        // height 32.808399 appears as 10 in every triple.
        Assert.Equal(new[] { "500010,4649776,10 500000,4649776,10 ", "5,6,10 3,4,10 0,0.5,10 " }, new[] { parts[0], parts[1] });

        handler.SetProjectionInfo("+proj=utm +zone=33 +ellps=WGS84 +datum=WGS84 +units=m +no_defs", "+proj=longlat +ellps=WGS84 +datum=WGS84 +no_defs");
        // Item 1 of the reversed first part is the point (500000, 4649776); easting 500000 lies on
        // UTM zone 33's central meridian of 15°E, and that northing lands near 42°N.
        string first = handler.MultiGeometryPoly(sf.Shape(0), 0, true)[0].Split(' ')[1];
        var lonLat = first.Split(',');
        Assert.Equal(15.0, double.Parse(lonLat[0], System.Globalization.CultureInfo.InvariantCulture), 6);
        Assert.Equal(42.0, double.Parse(lonLat[1], System.Globalization.CultureInfo.InvariantCulture), 4);
    }
}
