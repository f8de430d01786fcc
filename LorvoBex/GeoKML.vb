' Builds a KML 2.2 document in memory with System.Xml and writes it to disk. The constructor loads
' an empty kml root that declares the KML, gx, kml and atom namespaces, puts an xml header in
' front of it, and registers the "kml" prefix used by every XPath lookup. Callers create a
' Document under the root with AddDocument, which also records it as the target for folders. They
' then build placemarks, geometries, styles and extended data as elements in the KML namespace,
' appending them directly or grouping placemarks into name-keyed folders held in a list.
' AttachFolders must run after AddDocument and after grouping, then SaveKml writes the tree.
Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Xml
Imports System.Xml.XPath
Imports System.Collections.Generic
''' <summary>
''' Every element is created through m_KmlDocument, so nodes returned by one method can be passed as
''' parents to any other; a node from another XmlDocument would be rejected by AppendChild.
''' </summary>
Friend Class GeoKML
    'Add support for Polygons (with or without holes)
    'And this handles simple geometries
    Dim m_KmlDocument As XmlDocument
    ''' <summary>
    ''' Root kml element, found in NewKmlDocument as the sibling after the xml header.
    ''' </summary>
    Dim m_KmlNode As XmlElement
    ''' <summary>
    ''' Last Document element made by AddKmlDocument; AttachFolders appends to it, so with any
    ''' folders collected it must be set first, else AppendChild is called on Nothing.
    ''' </summary>
    Dim m_DocumentNode As XmlNode
    ''' <summary>
    ''' Maps prefix "kml" to the KML namespace; elements are created in the default KML namespace,
    ''' so an unprefixed XPath such as "name" would match nothing.
    ''' </summary>
    Dim m_ns As XmlNamespaceManager
    ''' <summary>
    ''' Folder elements made by MakeFolder for AddPlacemarkToFeatureFolder; they stay outside the
    ''' tree until AttachFolders moves them under m_DocumentNode, and their name child is the
    ''' grouping key.
    ''' </summary>
    Dim folders As New List(Of XmlNode)
    Friend Sub New()
        ' The empty kml root and header exist from construction on, so every other method can
        ' create nodes from m_KmlDocument immediately.
        Call NewKmlDocument("Layer")
    End Sub
    Friend Property KmlNode() As XmlNode
        Get
            Return m_KmlNode
        End Get
        Set(ByVal Value As XmlNode)
            ' The field is typed XmlElement, so under Option Strict Off the assigned node is cast
            ' at run time and any other node type throws InvalidCastException.
            m_KmlNode = Value
        End Set
    End Property
    Friend Sub SaveKml(ByVal FilePath As String)
        If Not (m_KmlDocument Is Nothing) Then
            ' XmlDocument.Save creates the file or overwrites an existing one at FilePath.
            m_KmlDocument.Save(FilePath)
        End If
    End Sub
    Private Sub NewKmlDocument(ByVal KmlFileName As String)
        m_KmlDocument = New XmlDocument
        ' QuoteSwap turns the single quotes into double quotes so the XML literal can sit inside a
        ' VB string; the default namespace makes kml the KML 2.2 namespace.
        m_KmlDocument.Load(New StringReader(QuoteSwap("<kml xmlns='http://www.opengis.net/kml/2.2' xmlns:gx='http://www.google.com/kml/ext/2.2' xmlns:kml='http://www.opengis.net/kml/2.2' xmlns:atom='http://www.w3.org/2005/Atom'></kml>")))
        ' The header must be inserted before the root is looked up below, because it becomes
        ' FirstChild and pushes the root to second place.
        Call WriteKmlHeader(m_KmlDocument)
        m_ns = New XmlNamespaceManager(m_KmlDocument.NameTable)
        m_ns.AddNamespace("kml", "http://www.opengis.net/kml/2.2")
        ' FirstChild is the header just inserted, so NextSibling is the kml root; without the
        ' header this would yield Nothing.
        m_KmlNode = m_KmlDocument.FirstChild.NextSibling
    End Sub
    ''' <summary>
    ''' The ByRef parameter has the same name as the field, so inside this method m_KmlDocument
    ''' means whatever document the caller passes; the header is placed in front of that document's
    ''' first child.
    ''' </summary>
    Friend Sub WriteKmlHeader(ByRef m_KmlDocument As XmlDocument)
        Dim xmlns As XmlNode = m_KmlDocument.CreateProcessingInstruction("xml", QuoteSwap("version='1.0' encoding='UTF-8'"))
        xmlns = m_KmlDocument.InsertBefore(xmlns, m_KmlDocument.FirstChild)
    End Sub
    Private Function QuoteSwap(ByRef pLineIn As String) As String
        ' Start 1 and count -1 replace every occurrence, e.g. version='1.0' becomes version="1.0".
        Dim pLineOut As String = Replace(pLineIn, "'", """", 1, -1, CompareMethod.Text)
        Return pLineOut
    End Function
    ''' <summary>
    ''' Adds outerBoundaryIs or innerBoundaryIs, then LinearRing, then coordinates under pXmlNode,
    ''' normally the element from AddPolygon, and returns the boundary element as Object. Call it
    ''' once with bOuter True for the outer ring and once with False per hole; sCoordinates is
    ''' written verbatim without checks.
    ''' </summary>
    Friend Function SetPolyCoords(ByVal bOuter As Boolean, ByVal pXmlNode As XmlNode, ByVal LinearID As String, ByVal sCoordinates As String)
        Dim sIs As String = ""
        If bOuter Then
            sIs = "outerBoundaryIs"
        Else
            sIs = "innerBoundaryIs"
        End If

        Dim pKmlNoad As XmlNode
        pKmlNoad = m_KmlDocument.CreateNode(XmlNodeType.Element, sIs, "http://www.opengis.net/kml/2.2")
        ' AppendChild returns the node it appended, so reassigning keeps the same reference; the
        ' same pattern recurs throughout the class.
        pKmlNoad = pXmlNode.AppendChild(pKmlNoad)
        Dim pKmlLinear As XmlNode = m_KmlDocument.CreateNode(XmlNodeType.Element, "LinearRing", "http://www.opengis.net/kml/2.2")
        pKmlLinear = pKmlNoad.AppendChild(pKmlLinear)

        Dim pKmlcontext As XmlNode = m_KmlDocument.CreateNode(XmlNodeType.Element, "coordinates", "http://www.opengis.net/kml/2.2")
        pKmlcontext = pKmlLinear.AppendChild(pKmlcontext)

        ' Setting InnerText escapes characters such as < and &, so the coordinate string is stored
        ' as literal text.
        pKmlcontext.InnerText = sCoordinates

        Return pKmlNoad

    End Function
    ''' <summary>
    ''' The attribute is created by the node's own owner document and carries no namespace, so KML
    ''' attributes such as id and name come out unprefixed.
    ''' </summary>
    Private Sub AddNodeAttribute(ByRef pXmlDomNode As XmlNode, ByRef pName As String, ByRef pValue As String)
        Dim pXmlDOmAttrib As XmlAttribute
        pXmlDOmAttrib = pXmlDomNode.Attributes.SetNamedItem(pXmlDomNode.OwnerDocument.CreateAttribute(pName))
        pXmlDOmAttrib.InnerText = pValue
    End Sub
    Friend Function AddDocument(ByVal pXmlDomNode As XmlNode, ByVal IsOpen As Boolean, ByVal isLocked As Boolean) As XmlNode
        ' Overload with name "New Document" and no id attribute.
        Dim node As XmlNode = AddKmlDocument(pXmlDomNode, IsOpen, isLocked, "New Document", "")
        Return node
    End Function
    Friend Function AddDocument(ByVal pXmlDomNode As XmlNode, ByVal IsOpen As Boolean, ByVal isLocked As Boolean, ByVal sName As String) As XmlNode
        ' Overload with a caller-supplied name and no id attribute.
        Dim node As XmlNode = AddKmlDocument(pXmlDomNode, IsOpen, isLocked, sName, "")
        Return node
    End Function
    Friend Function AddDocument(ByVal pXmlDomNode As XmlNode, _
                                ByVal IsOpen As Boolean, _
                                ByVal isLocked As Boolean, _
                                ByVal sName As String, _
                                ByVal ID As String) As XmlNode

        ' Full overload; an empty ID means no id attribute.
        Dim node As XmlNode = AddKmlDocument(pXmlDomNode, IsOpen, isLocked, sName, ID)
        Return node

    End Function
    ''' <summary>
    ''' Appends a Document with optional id, a name, an optional locked list style and an optional
    ''' open flag under pXmlDomNode, and records it in m_DocumentNode.
    ''' </summary>
    Private Function AddKmlDocument(ByVal pXmlDomNode As XmlNode, _
                                    ByVal IsOpen As Boolean, _
                                    ByVal isLocked As Boolean, _
                                    ByVal sName As String, _
                                    ByVal ID As String) As XmlNode
        Dim iOpen As Integer = 0
        If IsOpen = True Then iOpen = 1
        Dim pXmlDomNode2 As XmlNode
        Dim pXmlDomElem2 As XmlNode = m_KmlDocument.CreateNode(XmlNodeType.Element, "Document", "http://www.opengis.net/kml/2.2")
        ' An empty ID skips the attribute; Nothing would throw here, since Length is read on it.
        If ID.Length > 0 Then
            Call AddNodeAttribute(pXmlDomElem2, "id", ID)
        End If
        ' The Document is attached first and its children are appended to it afterwards, so name
        ' always comes before Style and open.
        pXmlDomElem2 = pXmlDomNode.AppendChild(pXmlDomElem2)
        pXmlDomNode2 = m_KmlDocument.CreateNode(XmlNodeType.Element, "name", "http://www.opengis.net/kml/2.2")
        pXmlDomNode2 = pXmlDomElem2.AppendChild(pXmlDomNode2)
        pXmlDomNode2.InnerText = sName
        ' A locked Document gets a ListStyle of checkHideChildren and is forced closed, e.g.
        ' IsOpen True with isLocked True writes no open element at all.
        If isLocked Then
            '<Style><ListStyle><listItemType>checkHideChildren</listItemType><bgColor>00ffffff</bgColor><maxSnippetLines>2</maxSnippetLines></ListStyle></Style><Folder><name>History</name><open>1</open></Folder>
            Dim tmp1 As XmlNode = m_KmlDocument.CreateNode(XmlNodeType.Element, "Style", "http://www.opengis.net/kml/2.2")
            Dim tmp2 As XmlNode = m_KmlDocument.CreateNode(XmlNodeType.Element, "ListStyle", "http://www.opengis.net/kml/2.2")
            Dim tmp3 As XmlNode = m_KmlDocument.CreateNode(XmlNodeType.Element, "listItemType", "http://www.opengis.net/kml/2.2")
            Dim tmp4 As XmlNode = m_KmlDocument.CreateNode(XmlNodeType.Element, "bgColor", "http://www.opengis.net/kml/2.2")
            Dim tmp5 As XmlNode = m_KmlDocument.CreateNode(XmlNodeType.Element, "maxSnippetLines", "http://www.opengis.net/kml/2.2")

            tmp1 = pXmlDomElem2.AppendChild(tmp1)
            tmp2 = tmp1.AppendChild(tmp2)
            tmp3 = tmp2.AppendChild(tmp3)
            tmp4 = tmp2.AppendChild(tmp4)
            tmp5 = tmp2.AppendChild(tmp5)

            tmp3.InnerText = "checkHideChildren"
            tmp4.InnerText = "00ffffff"
            tmp5.InnerText = "2"
            IsOpen = False
        End If
        Dim pXmlDomNode3 As XmlNode
        ' The open element is only written when it would be 1; a closed Document omits it rather
        ' than writing 0.
        If IsOpen Then
            pXmlDomNode3 = m_KmlDocument.CreateNode(XmlNodeType.Element, "open", "http://www.opengis.net/kml/2.2")
            pXmlDomNode3 = pXmlDomElem2.AppendChild(pXmlDomNode3)
            ' Under Option Strict Off the Integer is converted to the string "1".
            pXmlDomNode3.InnerText = iOpen
        End If
        ' Each call replaces the recorded Document, so with nested or repeated Documents the last
        ' one created receives the folders in AttachFolders.
        m_DocumentNode = pXmlDomElem2
        Return pXmlDomElem2
    End Function
    ''' <summary>
    ''' Appends a Folder straight under pXmlNode with name, description (even when empty) and open
    ''' as 0 or 1. It is not added to the folders list, so grouping and AttachFolders never see it.
    ''' </summary>
    Friend Function AddFolder(ByVal pXmlNode As XmlNode, _
                              ByVal FolderName As String, _
                              ByVal Description As String, _
                              ByVal IsOpen As Boolean) As XmlNode

        Dim iOpen As Integer = 0
        If IsOpen = True Then iOpen = 1
        Dim pFolderNode As XmlNode = m_KmlDocument.CreateNode(XmlNodeType.Element, "Folder", "http://www.opengis.net/kml/2.2")
        pFolderNode = pXmlNode.AppendChild(pFolderNode)
        Dim pNode1 As XmlNode = m_KmlDocument.CreateNode(XmlNodeType.Element, "name", "http://www.opengis.net/kml/2.2")
        pNode1 = pFolderNode.AppendChild(pNode1)
        pNode1.InnerText = FolderName
        Dim pDescNode As XmlNode = m_KmlDocument.CreateNode(XmlNodeType.Element, "description", "http://www.opengis.net/kml/2.2")
        pDescNode = pFolderNode.AppendChild(pDescNode)
        pDescNode.InnerText = Description
        Dim pOpenNode As XmlNode = m_KmlDocument.CreateNode(XmlNodeType.Element, "open", "http://www.opengis.net/kml/2.2")
        pOpenNode = pFolderNode.AppendChild(pOpenNode)
        pOpenNode.InnerText = iOpen
        Return pFolderNode
    End Function
    ''' <summary>
    ''' Moves every collected folder under m_DocumentNode, in name order when sort is True or in
    ''' creation order otherwise. AppendChild detaches a node from any current parent first, so a
    ''' second call re-appends the same folders at the end instead of duplicating them.
    ''' </summary>
    Friend Sub AttachFolders(ByVal sort As Boolean)
        Dim i As Integer = 0
        If sort Then
            ' Example: folders named b, a, c at indexes 0, 1, 2 give the index list 1, 0, 2, so a
            ' is appended first.
            Dim sOutList As List(Of Integer) = sortfolders(folders)
            For i = 0 To sOutList.Count - 1
                Dim node As XmlNode = folders(sOutList.Item(i))
                node = m_DocumentNode.AppendChild(node)
            Next
        Else
            For i = 0 To folders.Count - 1
                Dim node As XmlNode = folders(i)
                node = m_DocumentNode.AppendChild(node)
            Next
        End If

    End Sub
    ''' <summary>
    ''' Sorts the folder names with a Windows Forms ListBox set to Sorted, then for each sorted name
    ''' scans all folders and collects the index of every folder with that name. Folder names are
    ''' unique when built by AddPlacemarkToFeatureFolder, so each index appears once; the double
    ''' loop costs names times folders comparisons.
    ''' </summary>
    Private Function sortfolders(ByVal f As List(Of XmlNode)) As List(Of Integer)
        Dim sNumList As New List(Of Integer)
        Dim sn As New ListBox
        sn.Sorted = True
        Dim i As Integer
        For i = 0 To f.Count - 1
            ' The lookup needs m_ns for the kml prefix; a folder without a name child would make
            ' InnerText throw, but MakeFolder always writes one.
            sn.Items.Add(f(i).SelectSingleNode("kml:name", m_ns).InnerText)
        Next i
        Dim sub_bString As String
        Dim j As Integer
        For j = 0 To sn.Items.Count - 1
            ' Items holds Object values, converted to String implicitly under Option Strict Off.
            sub_bString = sn.Items.Item(j)
            For i = 0 To f.Count - 1
                If f(i).SelectSingleNode("kml:name", m_ns).InnerText = sub_bString Then
                    sNumList.Add(i)
                End If
            Next i
        Next
        Return sNumList
    End Function
    ''' <summary>
    ''' Builds a Folder with name and description that is not attached to any parent;
    ''' AddPlacemarkToFeatureFolder stores it in the folders list until AttachFolders places it.
    ''' </summary>
    Friend Function MakeFolder(ByVal FolderName As String, ByVal Description As String, ByVal IsOpen As Boolean, ByVal IsLocked As Boolean) As XmlNode

        '<Folder><name>History</name><open>1</open></Folder>
        Dim out As XmlNode
        Dim iOpen As Integer = 0
        If IsOpen = True Then iOpen = 1
        Dim tmp1 As XmlNode = m_KmlDocument.CreateNode(XmlNodeType.Element, "Folder", "http://www.opengis.net/kml/2.2")
        Dim tmp2 As XmlNode = m_KmlDocument.CreateNode(XmlNodeType.Element, "name", "http://www.opengis.net/kml/2.2")
        tmp2 = tmp1.AppendChild(tmp2)
        tmp2.InnerText = FolderName
        Dim tmp3 As XmlNode = m_KmlDocument.CreateNode(XmlNodeType.Element, "description", "http://www.opengis.net/kml/2.2")
        tmp3 = tmp1.AppendChild(tmp3)
        tmp3.InnerText = Description
        ' Same locked list style as in AddKmlDocument; a locked folder is forced closed, so no
        ' open element is written.
        If IsLocked Then
            '<Style><ListStyle><listItemType>checkHideChildren</listItemType><bgColor>00ffffff</bgColor><maxSnippetLines>2</maxSnippetLines></ListStyle></Style><Folder><name>History</name><open>1</open></Folder>
            Dim tmp9 As XmlNode = m_KmlDocument.CreateNode(XmlNodeType.Element, "Style", "http://www.opengis.net/kml/2.2")
            Dim tmp7 As XmlNode = m_KmlDocument.CreateNode(XmlNodeType.Element, "ListStyle", "http://www.opengis.net/kml/2.2")
            Dim tmp6 As XmlNode = m_KmlDocument.CreateNode(XmlNodeType.Element, "listItemType", "http://www.opengis.net/kml/2.2")
            Dim tmp5 As XmlNode = m_KmlDocument.CreateNode(XmlNodeType.Element, "bgColor", "http://www.opengis.net/kml/2.2")
            Dim tmp8 As XmlNode = m_KmlDocument.CreateNode(XmlNodeType.Element, "maxSnippetLines", "http://www.opengis.net/kml/2.2")

            tmp9 = tmp1.AppendChild(tmp9)
            tmp7 = tmp9.AppendChild(tmp7)
            tmp6 = tmp7.AppendChild(tmp6)
            tmp5 = tmp7.AppendChild(tmp5)
            tmp8 = tmp7.AppendChild(tmp8)

            tmp6.InnerText = "checkHideChildren"
            tmp5.InnerText = "00ffffff"
            tmp8.InnerText = "2"
            IsOpen = False
        End If

        ' As for Documents, open is written only as 1 and omitted when the folder is closed.
        If IsOpen Then
            Dim tmp4 As XmlNode
            tmp4 = m_KmlDocument.CreateNode(XmlNodeType.Element, "open", "http://www.opengis.net/kml/2.2")
            tmp4 = tmp1.AppendChild(tmp4)
            tmp4.InnerText = iOpen
        End If
        out = tmp1
        Return out
    End Function
    ''' <summary>
    ''' Puts the placemark into the folder whose name equals value, creating that folder when none
    ''' matches. IsOpen and IsLocked only shape a newly created folder; an existing one keeps its
    ''' settings. PlacemarkNode is ByRef and receives the appended node.
    ''' </summary>
    Friend Sub AddPlacemarkToFeatureFolder(ByRef PlacemarkNode As XmlNode, ByVal DocumentNode As XmlNode, ByVal value As String, ByVal IsOpen As Boolean, ByVal IsLocked As Boolean)
        Dim i As Integer = 0
        ' The first grouped placemark always creates the first folder.
        If folders.Count = 0 Then
            Dim newfolder As XmlNode = MakeFolder(value, "", IsOpen, IsLocked)
            PlacemarkNode = newfolder.AppendChild(PlacemarkNode)
            folders.Add(newfolder)
        Else
            Dim newfolder As Boolean = True
            For i = 0 To folders.Count - 1
                ' A folder is only created when no name matched, so at most one folder carries
                ' each name and the placemark is appended once.
                If folders(i).SelectSingleNode("kml:name", m_ns).InnerText = value Then
                    PlacemarkNode = folders(i).AppendChild(PlacemarkNode)
                    newfolder = False
                End If
            Next i
            If newfolder Then
                Dim node As XmlNode = MakeFolder(value, "", IsOpen, IsLocked)
                PlacemarkNode = node.AppendChild(PlacemarkNode)
                folders.Add(node)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Appends the placemark under the given parent; if it already sits in a folder it is moved,
    ''' not copied.
    ''' </summary>
    Friend Sub AddPlacemark(ByRef PlacemarkNode As XmlNode, ByVal DocumentNode As XmlNode)
        PlacemarkNode = DocumentNode.AppendChild(PlacemarkNode)
    End Sub
    Friend Function CreatePlacemark(ByVal PlaceName As String, _
                                    ByVal Description As String, _
                                    ByVal ID As String, _
                                    ByVal snippet As String, _
                                    ByVal IsVisible As Boolean, _
                                    ByVal IsOpen As Boolean) As XmlNode

        'id
        '-String	Placemark identifier. A string attribute that uniquely identifies a Placemark.
        'targetId
        '-String	Placemark update target. The Placemark updated by the Update (see NetworkLink) with an id that matches the targetId. See the Update element for more information. (deprecated in favor of <Update>)
        'name	-String	User-defined text displayed in the 3D viewer as the label for the object (for example, for a Placemark, Folder, or NetworkLink).
        'visibility	-Boolean	Specifies whether the feature is drawn in the 3D viewer when it is initially loaded. In order for a feature to be visible, the <visibility> tag of all its ancestors must also be set to 1.
        'open	-Boolean	Specifies whether a Document or Folder appears closed or open when first loaded into the Earth browser. Only affects Document or Folder. False: The children of the Document or Folder are hidden when the Document or Folder is first loaded into Earth. True: The children of the Document or Folder are shown when the Document or Folder is first loaded into Earth.
        Dim output As XmlNode
        ' KML booleans are written as 0 or 1, so both flags are converted before use.
        Dim ivisible As Integer = 0
        Dim iOpen As Integer = 0
        If IsVisible Then ivisible = 1
        If IsOpen Then iOpen = 1
        ' The Placemark is created detached; callers attach it with AddPlacemark or
        ' AddPlacemarkToFeatureFolder, usually after adding geometry and styleUrl children.
        Dim tmp1 As XmlNode = m_KmlDocument.CreateNode(XmlNodeType.Element, "Placemark", "http://www.opengis.net/kml/2.2")
        ' The id attribute is always written, even when ID is empty.
        Call AddNodeAttribute(tmp1, "id", ID)
        Dim tmp2 As XmlNode = m_KmlDocument.CreateNode(XmlNodeType.Element, "Snippet", "http://www.opengis.net/kml/2.2")
        tmp2 = tmp1.AppendChild(tmp2)
        ' Snippet always gets maxLines set to 0, whatever snippet text is passed.
        Call AddNodeAttribute(tmp2, "maxLines", "0")
        tmp2.InnerText = snippet
        Dim tmp3 As XmlNode = m_KmlDocument.CreateNode(XmlNodeType.Element, "name", "http://www.opengis.net/kml/2.2")
        tmp3 = tmp1.AppendChild(tmp3)
        tmp3.InnerText = PlaceName
        Dim tmp4 As XmlNode = m_KmlDocument.CreateNode(XmlNodeType.Element, "description", "http://www.opengis.net/kml/2.2")
        tmp4 = tmp1.AppendChild(tmp4)
        tmp4.InnerText = Description
        Dim tmp5 As XmlNode = m_KmlDocument.CreateNode(XmlNodeType.Element, "visibility", "http://www.opengis.net/kml/2.2")
        tmp5 = tmp1.AppendChild(tmp5)
        tmp5.InnerText = ivisible
        Dim tmp6 As XmlNode = m_KmlDocument.CreateNode(XmlNodeType.Element, "open", "http://www.opengis.net/kml/2.2")
        tmp6 = tmp1.AppendChild(tmp6)
        tmp6.InnerText = iOpen
        output = tmp1
        Return output
    End Function
    ''' <summary>
    ''' Appends an empty MultiGeometry under pXmlNode; passing the result as parent to AddPolygon,
    ''' AddLineString or AddPoint groups several geometries under one placemark.
    ''' </summary>
    Friend Function AddMultiGeometry(ByRef pXmlNode As XmlNode) As XmlNode
        Dim output As XmlNode
        Dim tmp1 As XmlNode = m_KmlDocument.CreateNode(XmlNodeType.Element, "MultiGeometry", "http://www.opengis.net/kml/2.2")
        tmp1 = pXmlNode.AppendChild(tmp1)
        output = tmp1
        Return output
    End Function
    ''' <summary>
    ''' XPath here searches only direct children, so it finds altitudeMode when given the geometry
    ''' node from AddPolygon, AddLineString or AddPoint rather than the Placemark above it.
    ''' </summary>
    Friend Sub ClampPlacemark(ByRef PlacemarkNode As XmlNode)
        'set altitude mode to clamp to ground
        Try
            Dim clampnode As XmlNode = PlacemarkNode.SelectSingleNode("kml:altitudeMode", m_ns)
            ' With no match SelectSingleNode returns Nothing, and the resulting exception is
            ' swallowed by the empty Catch, so the call silently leaves the node unchanged.
            clampnode.InnerText = "clampedToGround"
        Catch
        End Try
    End Sub
    ''' <summary>
    ''' Appends a Polygon with extrude, tessellate and altitudeMode written verbatim from the
    ''' strings given; its rings are added afterwards with SetPolyCoords on the returned node.
    ''' </summary>
    Friend Function AddPolygon(ByVal pXmlNode As XmlNode, ByVal polyID As String, Optional ByVal Extrude As String = "0", Optional ByVal Tessellate As String = "0", Optional ByVal AltitudeMode As String = "clampedToGround") As XmlNode
        Dim output As XmlNode
        Dim tmp1 As XmlNode = m_KmlDocument.CreateNode(XmlNodeType.Element, "Polygon", "http://www.opengis.net/kml/2.2")
        tmp1 = pXmlNode.AppendChild(tmp1)
        Dim tmp4 As XmlNode = m_KmlDocument.CreateNode(XmlNodeType.Element, "extrude", "http://www.opengis.net/kml/2.2")
        tmp4 = tmp1.AppendChild(tmp4)
        tmp4.InnerText = Extrude
        Dim tmp5 As XmlNode = m_KmlDocument.CreateNode(XmlNodeType.Element, "tessellate", "http://www.opengis.net/kml/2.2")
        tmp5 = tmp1.AppendChild(tmp5)
        tmp5.InnerText = Tessellate
        Dim tmp2 As XmlNode = m_KmlDocument.CreateNode(XmlNodeType.Element, "altitudeMode", "http://www.opengis.net/kml/2.2")
        tmp2 = tmp1.AppendChild(tmp2)
        tmp2.InnerText = AltitudeMode
        output = tmp1
        Return output
    End Function
    ''' <summary>
    ''' Appends a LineString with extrude, tessellate, altitudeMode and coordinates in that order,
    ''' all as passed.
    ''' </summary>
    Friend Function AddLineString(ByVal pXmlNode As XmlNode, ByVal polyID As String, ByVal sCoords As String, _
                                  Optional ByVal Extrude As String = "0", Optional ByVal Tessellate As String = "0", _
                                 Optional ByVal AltitudeMode As String = "clampedToGround") As XmlNode
        Dim output As XmlNode
        Dim tmp1 As XmlNode = m_KmlDocument.CreateNode(XmlNodeType.Element, "LineString", "http://www.opengis.net/kml/2.2")
        tmp1 = pXmlNode.AppendChild(tmp1)
        Dim tmp4 As XmlNode = m_KmlDocument.CreateNode(XmlNodeType.Element, "extrude", "http://www.opengis.net/kml/2.2")
        tmp4 = tmp1.AppendChild(tmp4)
        tmp4.InnerText = Extrude
        Dim tmp5 As XmlNode = m_KmlDocument.CreateNode(XmlNodeType.Element, "tessellate", "http://www.opengis.net/kml/2.2")
        tmp5 = tmp1.AppendChild(tmp5)
        tmp5.InnerText = Tessellate
        Dim tmp2 As XmlNode = m_KmlDocument.CreateNode(XmlNodeType.Element, "altitudeMode", "http://www.opengis.net/kml/2.2")
        tmp2 = tmp1.AppendChild(tmp2)
        tmp2.InnerText = AltitudeMode
        Dim tmp3 As XmlNode = m_KmlDocument.CreateNode(XmlNodeType.Element, "coordinates", "http://www.opengis.net/kml/2.2")
        tmp3 = tmp1.AppendChild(tmp3)
        tmp3.InnerText = sCoords
        output = tmp1
        Return output
    End Function
    ''' <summary>
    ''' Appends a Point with the same children as AddLineString; sCoords is expected to hold one
    ''' coordinate tuple but is not checked.
    ''' </summary>
    Friend Function AddPoint(ByVal pXmlNode As XmlNode, ByVal polyID As String, ByVal sCoords As String, _
                                  Optional ByVal Extrude As String = "0", Optional ByVal Tessellate As String = "0", _
                                 Optional ByVal AltitudeMode As String = "clampedToGround") As XmlNode
        Dim output As XmlNode
        Dim tmp1 As XmlNode = m_KmlDocument.CreateNode(XmlNodeType.Element, "Point", "http://www.opengis.net/kml/2.2")
        tmp1 = pXmlNode.AppendChild(tmp1)
        Dim tmp4 As XmlNode = m_KmlDocument.CreateNode(XmlNodeType.Element, "extrude", "http://www.opengis.net/kml/2.2")
        tmp4 = tmp1.AppendChild(tmp4)
        tmp4.InnerText = Extrude
        Dim tmp5 As XmlNode = m_KmlDocument.CreateNode(XmlNodeType.Element, "tessellate", "http://www.opengis.net/kml/2.2")
        tmp5 = tmp1.AppendChild(tmp5)
        tmp5.InnerText = Tessellate
        Dim tmp2 As XmlNode = m_KmlDocument.CreateNode(XmlNodeType.Element, "altitudeMode", "http://www.opengis.net/kml/2.2")
        tmp2 = tmp1.AppendChild(tmp2)
        tmp2.InnerText = AltitudeMode
        Dim tmp3 As XmlNode = m_KmlDocument.CreateNode(XmlNodeType.Element, "coordinates", "http://www.opengis.net/kml/2.2")
        tmp3 = tmp1.AppendChild(tmp3)
        tmp3.InnerText = sCoords
        output = tmp1
        Return output
    End Function

    ''' <summary>
    ''' Appends a BalloonStyle to pStyle, normally a Style element. An empty color becomes ffffff,
    ''' an empty textColor omits that element, and an empty text becomes $[description], a KML
    ''' entity that shows the feature's description. Children go in the order bgColor, textColor,
    ''' text.
    ''' </summary>
    Friend Sub AddBalloonStyle(ByRef pStyle As XmlNode, ByVal color As String, ByVal text As String, ByVal textColor As String, ByVal id As String)
        Dim style As XmlNode = m_KmlDocument.CreateNode(XmlNodeType.Element, "BalloonStyle", "http://www.opengis.net/kml/2.2")
        Dim bgcolor As XmlNode = m_KmlDocument.CreateNode(XmlNodeType.Element, "bgColor", "http://www.opengis.net/kml/2.2")
        Dim textColorNode As XmlNode = m_KmlDocument.CreateNode(XmlNodeType.Element, "textColor", "http://www.opengis.net/kml/2.2")
        Dim txt As XmlNode = m_KmlDocument.CreateNode(XmlNodeType.Element, "text", "http://www.opengis.net/kml/2.2")
        bgcolor = style.AppendChild(bgcolor)
        If color = "" Then color = "ffffff"
        bgcolor.InnerText = color
        If textColor = "" Then
        Else
            textColorNode = style.AppendChild(textColorNode)
            textColorNode.InnerText = textColor
        End If
        If text = "" Then
            txt.InnerText = "$[description]"
        Else
            txt.InnerText = text
        End If
        txt = style.AppendChild(txt)
        pStyle.AppendChild(style)
    End Sub
    ''' <summary>
    ''' Inserts a Style with the given id as the first child of pXmlDomNode, holding LineStyle color
    ''' and width and PolyStyle color and fill. Because each new style goes in front, styles added
    ''' later precede earlier ones and all precede features already present.
    ''' </summary>
    Friend Function AddPolyStyle(ByVal pXmlDomNode As XmlNode, ByVal sID As String, ByVal LineColor As String, ByVal PolyColor As String, ByVal LineWidth As String, Optional ByVal Fill As String = "1") As Object
        Dim pXmlDomNode2 As XmlNode
        Dim pXmlDomElem2 As XmlNode = m_KmlDocument.CreateNode(XmlNodeType.Element, "Style", "http://www.opengis.net/kml/2.2")
        ' When the parent has no children FirstChild is Nothing and InsertBefore appends instead.
        pXmlDomElem2 = pXmlDomNode.InsertBefore(pXmlDomElem2, pXmlDomNode.FirstChild)
        Call AddNodeAttribute(pXmlDomElem2, "id", sID)
        '<Style id="style1">
        '    <LineStyle>
        '        <color>ff0099ff</color>
        '        <width>10</width>
        '    </LineStyle>
        '    <PolyStyle>
        '        <color>7f00ff00</color>
        '    </PolyStyle>
        '</Style>
        Dim s1 As XmlNode = m_KmlDocument.CreateNode(XmlNodeType.Element, "LineStyle", "http://www.opengis.net/kml/2.2")
        s1 = pXmlDomElem2.AppendChild(s1)
        pXmlDomNode2 = m_KmlDocument.CreateNode(XmlNodeType.Element, "color", "http://www.opengis.net/kml/2.2")
        pXmlDomNode2 = s1.AppendChild(pXmlDomNode2)
        pXmlDomNode2.InnerText = LineColor
        Dim pXmlDomNode3 As XmlNode = m_KmlDocument.CreateNode(XmlNodeType.Element, "width", "http://www.opengis.net/kml/2.2")
        pXmlDomNode3 = s1.AppendChild(pXmlDomNode3)
        pXmlDomNode3.InnerText = LineWidth
        Dim s2 As XmlNode = m_KmlDocument.CreateNode(XmlNodeType.Element, "PolyStyle", "http://www.opengis.net/kml/2.2")
        s2 = pXmlDomElem2.AppendChild(s2)
        Dim pXmlDomNode5 As XmlNode = m_KmlDocument.CreateNode(XmlNodeType.Element, "color", "http://www.opengis.net/kml/2.2")
        pXmlDomNode5 = s2.AppendChild(pXmlDomNode5)
        pXmlDomNode5.InnerText = PolyColor
        Dim pXmlDomNode6 As XmlNode = m_KmlDocument.CreateNode(XmlNodeType.Element, "fill", "http://www.opengis.net/kml/2.2")
        pXmlDomNode6 = s2.AppendChild(pXmlDomNode6)
        pXmlDomNode6.InnerText = Fill

        Return pXmlDomElem2
    End Function
    'styleURL
    ''pointing to feature style
    Friend Sub AddStyleURL(ByVal pNode As XmlNode, _
                           ByVal sName As String)
        ' The text is written as given; a reference to a Style in the same file needs a leading
        ' "#", e.g. "#style1" for a Style created with id style1.
        Dim pStyleURLnode As XmlNode = m_KmlDocument.CreateNode(XmlNodeType.Element, "styleUrl", "http://www.opengis.net/kml/2.2")
        pStyleURLnode = pNode.AppendChild(pStyleURLnode)
        pStyleURLnode.InnerText = sName
    End Sub
    Friend Sub AddStyleURL(ByVal pNode As XmlNode, _
                         ByVal sName As String, _
                         ByVal sID As String)

        Dim pStyleURLnode As XmlNode = m_KmlDocument.CreateNode(XmlNodeType.Element, "styleUrl", "http://www.opengis.net/kml/2.2")
        pStyleURLnode = pNode.AppendChild(pStyleURLnode)
        pStyleURLnode.InnerText = sName
        ' Same as the overload above, plus an id attribute on the styleUrl element itself.
        Call AddNodeAttribute(pStyleURLnode, "id", sID)
    End Sub

    Private Function RandomNum() As Integer
        ' Rnd returns a value from 0 up to but not including 1, so the result runs from 1 to 1000;
        ' without Randomize, VB repeats the same sequence each run.
        RandomNum = Int((1000 * Rnd()) + 1)
    End Function
    Friend Property GetDocumentNode() As XmlNode
        Get
            ' Reading gives the Document last recorded by AddKmlDocument; assigning through the
            ' setter leaves it unchanged.
            Return m_DocumentNode
        End Get
        Set(ByVal value As XmlNode)

        End Set
    End Property
    Friend Function RegisterRollOverUrl(ByRef pXmlNode As XmlNode) As XmlNode
        ' Appends a styleUrl pointing at "#labelRollover"; it resolves only if a StyleMap or Style
        ' with exactly that id, case included, exists, e.g. one made by WriteLabelRollover.
        Dim pStyleURLnode As XmlNode = m_KmlDocument.CreateNode(XmlNodeType.Element, "styleUrl", "http://www.opengis.net/kml/2.2")
        pStyleURLnode = pXmlNode.AppendChild(pStyleURLnode)
        pStyleURLnode.InnerText = "#labelRollover"
        Return pStyleURLnode
    End Function
    'point style
    '<Style id="pad"><IconStyle><color>ff00ff00</color><scale>.3</scale><Icon><href>root://icons/palette-4.png</href><x>96</x><y>96</y><w>32</w><h>32</h></Icon></IconStyle><LabelStyle><scale>1</scale></LabelStyle></Style>
    Friend Function AddPointStyleNode(ByVal pXmlDomNode As XmlNode, _
                                      ByVal ID As String, _
                                      ByVal HexColor As String, _
                                      ByVal PointScale As String, _
                                      ByVal href As String, ByVal x As String, ByVal y As String, _
                                      ByVal w As String, ByVal h As String, ByVal LabelScale As String) As XmlNode

        ' Builds a Style with IconStyle (color, scale, and Icon with href, x, y, w, h) and
        ' LabelStyle (scale), inserted as the first child of pXmlDomNode like AddPolyStyle. All
        ' values are written as the strings given.
        Dim pXmlDomElem0 As XmlNode = m_KmlDocument.CreateNode(XmlNodeType.Element, "Style", "http://www.opengis.net/kml/2.2")
        Dim pXmlDomElem1 As XmlNode = m_KmlDocument.CreateNode(XmlNodeType.Element, "IconStyle", "http://www.opengis.net/kml/2.2")
        Dim pXmlDomElem2 As XmlNode = m_KmlDocument.CreateNode(XmlNodeType.Element, "color", "http://www.opengis.net/kml/2.2")
        Dim pXmlDomElem7 As XmlNode = m_KmlDocument.CreateNode(XmlNodeType.Element, "scale", "http://www.opengis.net/kml/2.2")
        Dim pXmlDomElem3 As XmlNode = m_KmlDocument.CreateNode(XmlNodeType.Element, "Icon", "http://www.opengis.net/kml/2.2")
        Dim pXmlDomElem4 As XmlNode = m_KmlDocument.CreateNode(XmlNodeType.Element, "href", "http://www.opengis.net/kml/2.2")
        Dim pXmlDomElem5 As XmlNode = m_KmlDocument.CreateNode(XmlNodeType.Element, "x", "http://www.opengis.net/kml/2.2")
        Dim pXmlDomElem6 As XmlNode = m_KmlDocument.CreateNode(XmlNodeType.Element, "y", "http://www.opengis.net/kml/2.2")
        Dim pXmlDomElem8 As XmlNode = m_KmlDocument.CreateNode(XmlNodeType.Element, "w", "http://www.opengis.net/kml/2.2")
        Dim pXmlDomElem9 As XmlNode = m_KmlDocument.CreateNode(XmlNodeType.Element, "h", "http://www.opengis.net/kml/2.2")
        Dim pXmlDomElem11 As XmlNode = m_KmlDocument.CreateNode(XmlNodeType.Element, "LabelStyle", "http://www.opengis.net/kml/2.2")
        Dim pXmlDomElem10 As XmlNode = m_KmlDocument.CreateNode(XmlNodeType.Element, "scale", "http://www.opengis.net/kml/2.2")

        ' Placed in front of existing children so the style precedes the features that reference
        ' it.
        pXmlDomElem0 = pXmlDomNode.InsertBefore(pXmlDomElem0, pXmlDomNode.FirstChild)
        Call AddNodeAttribute(pXmlDomElem0, "id", ID)
        'Part 1**********
        pXmlDomElem0.AppendChild(pXmlDomElem1)
        pXmlDomElem1.AppendChild(pXmlDomElem2)
        pXmlDomElem2.InnerText = HexColor
        pXmlDomElem1.AppendChild(pXmlDomElem7)
        pXmlDomElem7.InnerText = PointScale
        pXmlDomElem1.AppendChild(pXmlDomElem3)
        'Part 1.5)
        pXmlDomElem3.AppendChild(pXmlDomElem4)
        pXmlDomElem4.InnerText = href
        'Part 2)
        pXmlDomElem3.AppendChild(pXmlDomElem5)
        pXmlDomElem3.AppendChild(pXmlDomElem6)
        'Part 3)
        pXmlDomElem3.AppendChild(pXmlDomElem8)
        pXmlDomElem3.AppendChild(pXmlDomElem9)

        ' Texts are set after the elements are attached; the child order stays x, y, w, h as
        ' appended above.
        pXmlDomElem5.InnerText = x
        pXmlDomElem6.InnerText = y
        pXmlDomElem8.InnerText = w
        pXmlDomElem9.InnerText = h

        'Label
        pXmlDomElem0.AppendChild(pXmlDomElem11)
        pXmlDomElem11.AppendChild(pXmlDomElem10)
        pXmlDomElem10.InnerText = LabelScale
        Return pXmlDomElem0

    End Function

    Friend Function AddPointStyleNode(ByVal pXmlDomNode As XmlNode, _
                                      ByVal ID As String, _
                                      ByVal IconColor As String, _
                                      ByVal PointScale As String, _
                                       ByVal LabelColor As String, _
                                      ByVal href As String, ByVal LabelScale As String) As XmlNode

        ' Variant without icon cropping: IconStyle holds an optional color, scale, Icon with href
        ' and a fixed hotSpot, and LabelStyle holds scale then color.
        Dim styleElem As XmlNode = m_KmlDocument.CreateNode(XmlNodeType.Element, "Style", "http://www.opengis.net/kml/2.2")
        Dim iconStyleElem As XmlNode = m_KmlDocument.CreateNode(XmlNodeType.Element, "IconStyle", "http://www.opengis.net/kml/2.2")
        Dim colorElem As XmlNode = m_KmlDocument.CreateNode(XmlNodeType.Element, "color", "http://www.opengis.net/kml/2.2")
        Dim pscaleElem As XmlNode = m_KmlDocument.CreateNode(XmlNodeType.Element, "scale", "http://www.opengis.net/kml/2.2")
        Dim iconElem As XmlNode = m_KmlDocument.CreateNode(XmlNodeType.Element, "Icon", "http://www.opengis.net/kml/2.2")
        Dim iconHref As XmlNode = m_KmlDocument.CreateNode(XmlNodeType.Element, "href", "http://www.opengis.net/kml/2.2")

        Dim LabelStyleElem As XmlNode = m_KmlDocument.CreateNode(XmlNodeType.Element, "LabelStyle", "http://www.opengis.net/kml/2.2")
        Dim labelcolorElem As XmlNode = m_KmlDocument.CreateNode(XmlNodeType.Element, "color", "http://www.opengis.net/kml/2.2")
        Dim lscaleElem As XmlNode = m_KmlDocument.CreateNode(XmlNodeType.Element, "scale", "http://www.opengis.net/kml/2.2")

        Dim HotSpot As XmlNode = m_KmlDocument.CreateNode(XmlNodeType.Element, "hotSpot", "http://www.opengis.net/kml/2.2")

        ' Every style made by this overload uses the same hotSpot, 20 by 2 pixels, whatever icon
        ' href is passed.
        Call AddNodeAttribute(HotSpot, "x", "20")
        Call AddNodeAttribute(HotSpot, "y", "2")
        Call AddNodeAttribute(HotSpot, "xunits", "pixels")
        Call AddNodeAttribute(HotSpot, "yunits", "pixels")

        styleElem = pXmlDomNode.InsertBefore(styleElem, pXmlDomNode.FirstChild)
        Call AddNodeAttribute(styleElem, "id", ID)
        styleElem.AppendChild(iconStyleElem)
        ' An empty IconColor leaves the color element out, so the IconStyle falls back to the
        ' viewer's default color.
        If IconColor = "" Then
        Else
            iconStyleElem.AppendChild(colorElem)
            colorElem.InnerText = IconColor
        End If
        iconStyleElem.AppendChild(pscaleElem)
        pscaleElem.InnerText = PointScale
        iconStyleElem.AppendChild(iconElem)
        'Part 1.5)
        iconElem.AppendChild(iconHref)
        iconHref.InnerText = href
        iconStyleElem.AppendChild(HotSpot)
        styleElem.AppendChild(LabelStyleElem)
        LabelStyleElem.AppendChild(lscaleElem)
        LabelStyleElem.AppendChild(labelcolorElem)
        labelcolorElem.InnerText = LabelColor
        lscaleElem.InnerText = LabelScale

        Return styleElem

    End Function
    ''' <summary>
    ''' Appends a StyleMap with id ID whose normal pair points to styleURL1 and highlight pair to
    ''' styleURL2. Unlike the style methods it is appended at the end, not inserted first, and the
    ''' urls are written as given, so local styles need a leading "#".
    ''' </summary>
    Friend Function WriteLabelRollover(ByVal pXmlDomNode As XmlNode, ByVal ID As String, ByVal styleURL1 As String, ByVal styleURL2 As String) As XmlNode
        '<StyleMap id="LabelRollover">
        '<Pair>
        '    <key>normal</key>
        '    <styleUrl>#pad_normal</styleUrl>
        '</Pair>
        '<Pair>
        ' <key>highlight</key>
        ' <styleUrl>#pad_hl</styleUrl>
        '</Pair>
        '</StyleMap>
        Dim map As XmlNode = m_KmlDocument.CreateNode(XmlNodeType.Element, "StyleMap", "http://www.opengis.net/kml/2.2")
        Dim pair2 As XmlNode = m_KmlDocument.CreateNode(XmlNodeType.Element, "Pair", "http://www.opengis.net/kml/2.2")
        Dim pair2key As XmlNode = m_KmlDocument.CreateNode(XmlNodeType.Element, "key", "http://www.opengis.net/kml/2.2")
        Dim pair2styleurl As XmlNode = m_KmlDocument.CreateNode(XmlNodeType.Element, "styleUrl", "http://www.opengis.net/kml/2.2")

        Dim pair1 As XmlNode = m_KmlDocument.CreateNode(XmlNodeType.Element, "Pair", "http://www.opengis.net/kml/2.2")
        Dim pair1key As XmlNode = m_KmlDocument.CreateNode(XmlNodeType.Element, "key", "http://www.opengis.net/kml/2.2")
        Dim pair1styleurl As XmlNode = m_KmlDocument.CreateNode(XmlNodeType.Element, "styleUrl", "http://www.opengis.net/kml/2.2")

        Call AddNodeAttribute(map, "id", ID)
        pair2key.InnerText = "normal"
        pair2styleurl.InnerText = styleURL1

        pair1key.InnerText = "highlight"
        pair1styleurl.InnerText = styleURL2


        ' The map is attached before its pairs are appended, so normal always precedes highlight.
        pXmlDomNode.AppendChild(map)
        map.AppendChild(pair2)
        pair2.AppendChild(pair2key)
        pair2.AppendChild(pair2styleurl)

        map.AppendChild(pair1)
        pair1.AppendChild(pair1key)
        pair1.AppendChild(pair1styleurl)

        Return map
    End Function

    Friend Sub NewTimeSpan()
        Dim pStyleNode As XmlNode = m_KmlDocument.CreateNode(XmlNodeType.Element, "Style", "http://www.opengis.net/kml/2.2")

    End Sub

    Friend Function CreateExtendedData() As XmlNode
        ' Returns a detached ExtendedData element; attach it later with the CreateExtendedData
        ' overload that takes both nodes.
        Dim extNode As XmlNode = m_KmlDocument.CreateNode(XmlNodeType.Element, "ExtendedData", "http://www.opengis.net/kml/2.2")
        Return extNode
    End Function

    Friend Function CreateExtendedData(ByRef placemark As XmlNode) As XmlNode
        Dim extNode As XmlNode = m_KmlDocument.CreateNode(XmlNodeType.Element, "ExtendedData", "http://www.opengis.net/kml/2.2")
        ' Variant that creates ExtendedData and appends it to the placemark in one step.
        extNode = placemark.AppendChild(extNode)
        Return extNode
    End Function

    ''' <summary>
    ''' Appends a Data element with a name attribute, a value child and, when displayName is not
    ''' empty, a displayName child after the value. Calling it twice with the same name adds two
    ''' Data elements rather than replacing one.
    ''' </summary>
    Friend Sub AppendData(ByRef extendedData As XmlNode, ByVal name As String, ByVal value As String, Optional ByVal displayName As String = "")
        Dim dataNode As XmlNode = m_KmlDocument.CreateNode(XmlNodeType.Element, "Data", "http://www.opengis.net/kml/2.2")
        Call AddNodeAttribute(dataNode, "name", name)
        dataNode = extendedData.AppendChild(dataNode)
        Dim valueNode As XmlNode = m_KmlDocument.CreateNode(XmlNodeType.Element, "value", "http://www.opengis.net/kml/2.2")
        valueNode = dataNode.AppendChild(valueNode)
        valueNode.InnerText = value
        ' The default is an empty string, which skips displayName; Nothing would throw on Length.
        If displayName.Length > 0 Then
            Dim nameNode As XmlNode = m_KmlDocument.CreateNode(XmlNodeType.Element, "displayName", "http://www.opengis.net/kml/2.2")
            nameNode = dataNode.AppendChild(nameNode)
            nameNode.InnerText = displayName
        End If
    End Sub

    Friend Sub CreateExtendedData(ByRef extData As XmlNode, ByRef placemark As XmlNode)
        ' extData is ByRef and receives the appended node, which is the same element now placed
        ' under the placemark.
        extData = placemark.AppendChild(extData)
    End Sub
End Class
