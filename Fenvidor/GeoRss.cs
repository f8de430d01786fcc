/*
 * Writes GeoRSS feeds in two independent ways that share no state: an in-memory XmlDocument path
 * and a streaming XmlTextWriter path. The document path is built by calling writeRssHeader,
 * addRSSNode, addChannel and then addItem any number of times, and saveGeoRss writes the finished
 * tree. The streaming path starts in the constructor, which creates the file and opens the rss
 * element. writeChannel then opens the channel, the item writers append items one at a time, and
 * Close ends both open elements and releases the file. gisAttribute carries the name/value pairs
 * that become extra per-item elements.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Xml;

namespace Fenvidor
{
    public class GeoRss
    {

        /// <summary>
        /// Opening the writer here means the target file is created, and held open until Close, as
        /// soon as the object exists. hasAttributes only selects which URI is bound to the shp
        /// prefix.
        /// </summary>
        public GeoRss(string path, bool hasAttributes)
        {
            GeoRssWriter(path, hasAttributes);
        }

        #region members
        /// <summary>
        /// Backs only the document-building methods; the streaming methods never touch it.
        /// </summary>
        private XmlDocument _rssDocument = new XmlDocument();
        private XmlNode _rss;
        private XmlNode _channel;
        /// <summary>
        /// Streaming writer created by GeoRssWriter; every public write method and Close rely on it
        /// being open.
        /// </summary>
        private XmlTextWriter _xmlWriter;
        #endregion

        /// <summary>
        /// Call this before addRSSNode so the processing instruction is appended ahead of the root
        /// element.
        /// </summary>
        internal void writeRssHeader()
        {
            XmlNode xmlHeader = _rssDocument.CreateProcessingInstruction("xml", "version=\"1.0\" encoding=\"UTF-8\"");
            _rssDocument.AppendChild(xmlHeader);
        }

        /// <summary>
        /// Must run before addChannel, which appends to _rss and would dereference null otherwise.
        /// </summary>
        internal void addRSSNode()
        {

            _rss = _rssDocument.CreateNode(XmlNodeType.Element, "rss", "");
            // Using the xmlns prefix with the xmlns namespace URI makes this attribute a namespace
            // declaration binding the georss prefix, not an ordinary attribute.
            XmlAttribute attr = _rssDocument.CreateAttribute("xmlns", "georss", "http://www.w3.org/2000/xmlns/");
            attr.Value = "http://www.georss.org/georss";

            _rssDocument.AppendChild(_rss);
            _rss.Attributes.Append(attr);
        }

        //test ns
        internal void nspc()
        {
            XmlDocument doc = new XmlDocument();
            XmlDeclaration xmldecl = doc.CreateXmlDeclaration("1.0", "utf-8", null);
            doc.AppendChild(xmldecl);
            XmlElement root = doc.CreateElement("MainElement", "abc");
            doc.AppendChild(root);
            root.SetAttribute("xmlns", "abc");
            XmlAttribute ns = doc.CreateAttribute("xmlns", "j", "http://www.w3.org/2000/xmlns/");
            ns.Value = "jxd";
            root.SetAttributeNode(ns);
            XmlElement userId = doc.CreateElement("j", "UserID", "jxd");
            XmlElement id = doc.CreateElement("j", "ID", "jxd");
            userId.AppendChild(id);
            root.AppendChild(userId);
            doc.Save(@"c:/test.xml");

        }

        //another ns test
        //http://msdn.microsoft.com/en-us/library/system.xml.xmldocument.createattribute.aspx
        internal void ns2()
        {
            string xmlns = "http://mydomain.com/URL";

            string xmlnsXsi = "http://www.w3.org/2001/XMLSchema-instance";

            // Create Xml Document
            XmlDocument xml = new XmlDocument();
            // Add Xml Declaration
            xml.AppendChild(xml.CreateXmlDeclaration("1.0", "UTF-8", string.Empty));

            // Add Xml Document Root
            XmlNode xmlDocumentRoot = xml.AppendChild(xml.CreateElement("TestRoot", xmlns));

            // Add attribute elements into Xml Document Root
            XmlAttribute xmlAttributeNil = xml.CreateAttribute("xmlns", "xsi", "http://www.w3.org/2000/xmlns/");
            xmlAttributeNil.InnerText = xmlnsXsi;
            xmlDocumentRoot.Attributes.Append(xmlAttributeNil);

            xmlAttributeNil = xml.CreateAttribute("schemaLocation", xmlnsXsi);
            xmlAttributeNil.InnerText = string.Format("{0}/SaleComparableSearchCriteria.xsd", xmlns);
            xmlDocumentRoot.Attributes.Append(xmlAttributeNil);

            // Create Element in Tree Map
            XmlNode xmlNodeSubjectProperty = xmlDocumentRoot.AppendChild(xml.CreateElement("SubjectProperty", xmlns));

            XmlElement xmlElementLatitude = xml.CreateElement("Latitude", xmlns);
            xmlElementLatitude.SetAttribute("nil", xmlnsXsi, "true");
            xmlNodeSubjectProperty.AppendChild(xmlElementLatitude);

            // Save the document to a file.
            xml.Save(@"C:\_data\_scratchOutput\ns2.xml");
        }

        /// <summary>
        /// Each call appends a new channel under _rss and repoints _channel at it, so later addItem
        /// calls go to the most recent channel.
        /// </summary>
        internal void addChannel(string title, string description, string link, string docs, string lastBuildDate, string pubDate)
        {
            _channel = _rssDocument.CreateNode(XmlNodeType.Element, "channel", "");
            _rss.AppendChild(_channel);

            XmlNode title_node = _rssDocument.CreateNode(XmlNodeType.Element, "title", "");
            XmlNode description_node = _rssDocument.CreateNode(XmlNodeType.Element, "description", "");
            XmlNode link_node = _rssDocument.CreateNode(XmlNodeType.Element, "link", "");
            XmlNode docs_node = _rssDocument.CreateNode(XmlNodeType.Element, "docs", "");
            XmlNode lastBuildDate_node = _rssDocument.CreateNode(XmlNodeType.Element, "lastBuildDate", "");
            XmlNode pubDate_node = _rssDocument.CreateNode(XmlNodeType.Element, "pubDate", "");
            XmlNode generator_node = _rssDocument.CreateNode(XmlNodeType.Element, "generator", "");

            title_node.InnerText = title;
            description_node.InnerText = description;
            link_node.InnerText = link;
            docs_node.InnerText = docs;
            lastBuildDate_node.InnerText = lastBuildDate;
            pubDate_node.InnerText = pubDate;
            // The generator text is fixed and not taken from any parameter.
            generator_node.InnerText = "LorvoBex V.1.44.96 http://mapfeed.example";

            _channel.AppendChild(title_node);
            _channel.AppendChild(description_node);
            _channel.AppendChild(link_node);
            _channel.AppendChild(docs_node);
            _channel.AppendChild(lastBuildDate_node);
            _channel.AppendChild(pubDate_node);
            _channel.AppendChild(generator_node);
        }

        /// <summary>
        /// Requires addChannel to have run first, since the item is appended to _channel.
        /// </summary>
        internal void addItem(string title, string description, string link, string guid, bool isPermaLink, string pubDate, string latitude, string longitude)
        {
            XmlNode item = _rssDocument.CreateNode(XmlNodeType.Element, "item", "");
            _channel.AppendChild(item);

            XmlNode title_node = _rssDocument.CreateNode(XmlNodeType.Element, "title", "");
            XmlNode description_node = _rssDocument.CreateNode(XmlNodeType.Element, "description", "");
            XmlNode link_node = _rssDocument.CreateNode(XmlNodeType.Element, "link", "");
            XmlNode pubDate_node = _rssDocument.CreateNode(XmlNodeType.Element, "pubDate", "");
            // The element is created in the georss namespace, which addRSSNode declares on the
            // root, so the saved output reuses that georss prefix.
            XmlNode point_node = _rssDocument.CreateNode(XmlNodeType.Element, "georss:point", "http://www.georss.org/georss");

            title_node.InnerText = title;
            description_node.InnerText = description;
            link_node.InnerText = link;
            pubDate_node.InnerText = pubDate;
            // The point text is the two strings joined by a comma with no space, e.g. latitude
            // "45.5" and longitude "-122.6" give "45.5,-122.6"; no numeric parsing or validation
            // happens.
            point_node.InnerText = latitude + "," + longitude;
            
            item.AppendChild(title_node);
            item.AppendChild(description_node);
            item.AppendChild(link_node);
            item.AppendChild(pubDate_node);
            item.AppendChild(point_node);
        }

        /// <summary>
        /// Serialises the whole tree built so far; it is independent of the streaming writer and
        /// its file.
        /// </summary>
        internal void saveGeoRss(string path)
        {
            _rssDocument.Save(path);
        }


        /// <summary>
        /// Leaves the rss element open so that everything written later nests inside it until Close
        /// ends it.
        /// </summary>
        internal void GeoRssWriter(string path, bool customAttributes)
        {
            // Encoding.UTF8 here also sets the encoding named in the declaration that
            // WriteStartDocument emits.
            _xmlWriter = new XmlTextWriter(path, System.Text.Encoding.UTF8);
            _xmlWriter.WriteStartDocument();
            // Line breaks and indentation are written by hand throughout, since the writer's own
            // formatting is not switched on.
            _xmlWriter.WriteWhitespace(Environment.NewLine);
            _xmlWriter.WriteStartElement("rss");
            _xmlWriter.WriteAttributeString("version", "2.0");
            // The prefixed names are written as literal attribute names, declaring georss and shp
            // on the root so that the later georss: and shp: element names resolve to these URIs.
            _xmlWriter.WriteAttributeString("xmlns:georss", "http://www.georss.org/georss");
            // Only the namespace URI bound to shp differs between the two branches; the prefix
            // stays the same.
            if (customAttributes)
                _xmlWriter.WriteAttributeString("xmlns:shp", "http://mapfeed.example/xml");
            else
                _xmlWriter.WriteAttributeString("xmlns:shp", "http://www.mapfeed.example/gis");
            _xmlWriter.WriteWhitespace(Environment.NewLine);
        }
       
        /// <summary>
        /// Call once, after construction and before any item writer: the channel start tag is left
        /// open so items become its children, and Close ends it.
        /// </summary>
        public void writeChannel(string title, string description, string link, string pubDate)
        {
            _xmlWriter.WriteStartElement("channel");
            _xmlWriter.WriteWhitespace(Environment.NewLine);
            // Channel children are indented six spaces and item children twelve, matching the
            // whitespace written in the item writers.
            _xmlWriter.WriteWhitespace("      ");
            _xmlWriter.WriteElementString("generator", "mapfeed.example");
            _xmlWriter.WriteWhitespace(Environment.NewLine);
            _xmlWriter.WriteWhitespace("      ");
            _xmlWriter.WriteElementString("title", title);
            _xmlWriter.WriteWhitespace(Environment.NewLine);
            _xmlWriter.WriteWhitespace("      ");
            _xmlWriter.WriteElementString("description", description);
            _xmlWriter.WriteWhitespace(Environment.NewLine);
            _xmlWriter.WriteWhitespace("      ");
            _xmlWriter.WriteElementString("link", link);
            _xmlWriter.WriteWhitespace(Environment.NewLine);
            _xmlWriter.WriteWhitespace("      ");
            _xmlWriter.WriteElementString("pubDate", pubDate);
            _xmlWriter.WriteWhitespace(Environment.NewLine);
            _xmlWriter.WriteWhitespace("      ");
            _xmlWriter.WriteElementString("language", "en-us");
            _xmlWriter.WriteWhitespace(Environment.NewLine);
        }

        /// <summary>
        /// Writes a complete, closed item element, so calls can repeat for any number of items
        /// between writeChannel and Close.
        /// </summary>
        public void ItemWriter(string title, string description, string link, string latitude, string longitude)
        {
            _xmlWriter.WriteWhitespace("      ");
            _xmlWriter.WriteStartElement("item");
            _xmlWriter.WriteWhitespace(Environment.NewLine);
            _xmlWriter.WriteWhitespace("            ");
            _xmlWriter.WriteElementString("title", title);
            _xmlWriter.WriteWhitespace(Environment.NewLine);
            _xmlWriter.WriteWhitespace("            ");
            _xmlWriter.WriteElementString("description", description);
            _xmlWriter.WriteWhitespace(Environment.NewLine);
            _xmlWriter.WriteWhitespace("            ");
            _xmlWriter.WriteElementString("link", link);
            _xmlWriter.WriteWhitespace(Environment.NewLine);
            _xmlWriter.WriteWhitespace("            ");
            // Same comma-joined text as addItem; the georss prefix relies on the declaration
            // written in GeoRssWriter.
            _xmlWriter.WriteElementString("georss:point", latitude + "," + longitude);
            _xmlWriter.WriteWhitespace(Environment.NewLine);
            _xmlWriter.WriteWhitespace("      ");
            _xmlWriter.WriteEndElement();
            _xmlWriter.WriteWhitespace(Environment.NewLine);
        }

        /// <summary>
        /// Same layout as the simpler overload, plus one shp element per attribute after the point.
        /// </summary>
        public void ItemWriter(string title, string description, string link, List<gisAttribute> atts, string latitude, string longitude)
        {
            _xmlWriter.WriteWhitespace("      ");
            _xmlWriter.WriteStartElement("item");
            _xmlWriter.WriteWhitespace(Environment.NewLine);
            _xmlWriter.WriteWhitespace("            ");
            _xmlWriter.WriteElementString("title", title);
            _xmlWriter.WriteWhitespace(Environment.NewLine);
            _xmlWriter.WriteWhitespace("            ");
            _xmlWriter.WriteElementString("description", description);
            _xmlWriter.WriteWhitespace(Environment.NewLine);
            _xmlWriter.WriteWhitespace("            ");
            _xmlWriter.WriteElementString("link", link);
            _xmlWriter.WriteWhitespace(Environment.NewLine);
            _xmlWriter.WriteWhitespace("            ");
            _xmlWriter.WriteElementString("georss:point", latitude + "," + longitude);
            _xmlWriter.WriteWhitespace(Environment.NewLine);

            // Each pair becomes one element named with the shp prefix, e.g. FieldName "ZONE" and
            // FieldValue "R1" give <shp:ZONE>R1</shp:ZONE>. An empty list adds nothing, and a null
            // list throws at atts.Count.
            for (int i = 0; i < atts.Count; i++)
            {
                _xmlWriter.WriteWhitespace("            ");
                _xmlWriter.WriteElementString("shp:" + atts[i].FieldName, atts[i].FieldValue);
                _xmlWriter.WriteWhitespace(Environment.NewLine);
            }
            _xmlWriter.WriteWhitespace("      ");
            _xmlWriter.WriteEndElement();
            _xmlWriter.WriteWhitespace(Environment.NewLine);
        }

        /// <summary>
        /// Same as the attribute overload but emits georss:line instead of georss:point, passing
        /// coordinates through exactly as given with no reformatting.
        /// </summary>
        public void LineItemWriter(string title, string description, string link, List<gisAttribute> atts, string coordinates)
        {
            _xmlWriter.WriteWhitespace("      ");
            _xmlWriter.WriteStartElement("item");
            _xmlWriter.WriteWhitespace(Environment.NewLine);
            _xmlWriter.WriteWhitespace("            ");
            _xmlWriter.WriteElementString("title", title);
            _xmlWriter.WriteWhitespace(Environment.NewLine);
            _xmlWriter.WriteWhitespace("            ");
            _xmlWriter.WriteElementString("description", description);
            _xmlWriter.WriteWhitespace(Environment.NewLine);
            _xmlWriter.WriteWhitespace("            ");
            _xmlWriter.WriteElementString("link", link);
            _xmlWriter.WriteWhitespace(Environment.NewLine);
            _xmlWriter.WriteWhitespace("            ");
            _xmlWriter.WriteElementString("georss:line", coordinates);
            _xmlWriter.WriteWhitespace(Environment.NewLine);

            // Attributes follow the line element in list order, using the same shp naming as the
            // point overload.
            for (int i = 0; i < atts.Count; i++)
            {
                _xmlWriter.WriteWhitespace("            ");
                _xmlWriter.WriteElementString("shp:" + atts[i].FieldName, atts[i].FieldValue);
                _xmlWriter.WriteWhitespace(Environment.NewLine);
            }
            _xmlWriter.WriteWhitespace("      ");
            _xmlWriter.WriteEndElement();
            _xmlWriter.WriteWhitespace(Environment.NewLine);
        }

        /// <summary>
        /// The first end tag closes the channel from writeChannel and the second closes rss from
        /// the constructor, so this pairing relies on writeChannel having been called once and
        /// every item already being closed.
        /// </summary>
        public void Close()
        {
            _xmlWriter.WriteEndElement();
            _xmlWriter.WriteWhitespace(Environment.NewLine);
            _xmlWriter.WriteEndElement();
            _xmlWriter.WriteWhitespace(Environment.NewLine);
            _xmlWriter.WriteEndDocument();
            // Flushing before Close pushes any buffered text to the file, and Close then releases
            // it; the writer cannot be used afterwards.
            _xmlWriter.Flush();
            _xmlWriter.Close();
        }
    }

    /// <summary>
    /// Name/value pair for one extra item field; both default to empty strings, so an unset value
    /// yields an empty element.
    /// </summary>
    public class gisAttribute
    {
        public string FieldName = "";
        public string FieldValue = "";
    }
}
