/*
 * Writes a GeoRSS file twice, first through the streaming writer (constructor flag true) and then
 * by building the document node by node and saving it, and reads each back with XPath.
 */
using System.Collections.Generic;
using System.IO;
using System.Xml;
using Fenvidor;
using Xunit;

public class GeoRssTests
{
    [Fact]
    public void WritesChannelPointAndLineItemsWithAttributes()
    {
        string path = Path.GetTempFileName();
        var rss = new GeoRss(path, true);
        rss.writeChannel("Wells", "All wells", "http://example.org", "Mon, 14 Dec 2026 10:00:00 GMT");
        var atts = new List<gisAttribute> { new gisAttribute { FieldName = "DEPTH", FieldValue = "12 & 3" } };
        rss.ItemWriter("Well 1", "first", "http://example.org/1", atts, "45.5", "-122.6");
        rss.LineItemWriter("Road", "a road", "http://example.org/2", atts, "45.5 -122.6 45.6 -122.7");
        rss.Close();

        var doc = new XmlDocument();
        doc.Load(path);
        var ns = new XmlNamespaceManager(doc.NameTable);
        ns.AddNamespace("georss", "http://www.georss.org/georss");
        // The shp prefix is bound to whatever URI the root element declares, so the test does not
        // fix that namespace.
        ns.AddNamespace("shp", doc.DocumentElement.GetAttribute("xmlns:shp"));
        Assert.Equal("Wells", doc.SelectSingleNode("/rss/channel/title").InnerText);
        // A point item is written as latitude and longitude joined by a comma, while a line item
        // keeps its coordinate string as passed.
        Assert.Equal("45.5,-122.6", doc.SelectSingleNode("/rss/channel/item[1]/georss:point", ns).InnerText);
        Assert.Equal("45.5 -122.6 45.6 -122.7", doc.SelectSingleNode("/rss/channel/item[2]/georss:line", ns).InnerText);
        // A count of 2 shows the attribute is written on both items, and the value "12 & 3"
        // round-trips, so the ampersand is escaped on write.
        Assert.Equal(2, doc.SelectNodes("/rss/channel/item/shp:DEPTH[. = '12 & 3']", ns).Count);

        var built = new GeoRss(Path.GetTempFileName(), false);
        built.writeRssHeader();
        built.addRSSNode();
        built.addChannel("Wells", "All wells", "http://example.org", "", "", "");
        built.addItem("Well 1", "first", "http://example.org/1", "1", false, "", "45.5", "-122.6");
        // The document is saved over the first file's path, not the temp file given to its
        // constructor, and that path is what gets reloaded.
        built.saveGeoRss(path);
        doc.Load(path);
        Assert.Equal("45.5,-122.6", doc.SelectSingleNode("/rss/channel/item/georss:point", ns).InnerText);
    }
}
