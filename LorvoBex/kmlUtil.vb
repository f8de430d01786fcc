' Gathers the settings and working state of one shapefile-to-KML export into a single object of
' Friend fields with defaults. The class has no behaviour of its own. It ties together the source
' shapefile and layer, an attribute table, the KmlPolyStyle array, and the on/off options for
' geometry, labels, centroids, folders and balloons.
Imports MapWinGeoProc

Friend Class kmlUtil
    Friend m_sf As MapWinGIS.Shapefile
    Friend m_layer As MapWindow.Interfaces.Layer
    Friend m_sfName As String = ""
    Friend m_sfPath As String = ""
    Friend m_sShapeType As String
    Friend m_sfProjection As String
    ''' <summary>
    ''' Same proj4 text that Shape2KML.LoadImageLayer compares against, describing WGS84
    ''' longitude/latitude. m_bReproject starts False.
    ''' </summary>
    Friend _targetProjection As String = "+proj=longlat +ellps=WGS84 +datum=WGS84 +no_defs"
    Friend m_bReproject As Boolean = False
    ''' <summary>
    ''' Created along with the object under the name DBF, so it is never Nothing on a new instance,
    ''' although it starts with no columns.
    ''' </summary>
    Friend m_table As New System.Data.DataTable("DBF")
    Friend m_selected As System.Data.DataTable
    Friend m_oldRow As Integer
    Friend m_oldCol As Integer
    Public gb_selected_column As Integer
    Friend m_sFilePath As String
    Friend m_shape As MapWindow.Interfaces.Shapes
    Friend m_owner As System.Windows.Forms.Form
    Friend m_sKmlLayerName As String
    Friend m_Height As Double
    Friend m_AltitudeMode As String
    Friend m_Opacity As Integer
    Friend m_bFill As Boolean
    ''' <summary>
    ''' Stays Nothing until an array is assigned, so code that reads it must allow for an unset
    ''' array.
    ''' </summary>
    Friend m_Styles() As KmlPolyStyle
    Friend m_iArrayCount As Long
    Friend m_bUseZ As Boolean
    Friend m_bNoZs As Boolean
    Friend m_bUseInput As Boolean
    Friend m_bUseAttributeForHeight As Boolean
    Friend m_FieldIndexForHeight As Integer
    Friend m_bLinkLoaded As Boolean
    Friend m_sLinkPath As String
    Friend m_bCheckWindingOrder As Boolean
    Friend m_sFeatureName As String
    Friend m_iFeatureNameIndex As Integer
    Friend m_sFeatureIndexName As String
    Friend m_iFeatureIndexIndex As Integer
    Friend m_sSnippetName As String
    Friend m_iSnippetNameIndex As Integer
    Friend m_sFolderAttribute As String
    Friend m_iFolderAttributeIndex As Integer
    Friend m_sAttributeName As System.Collections.Specialized.StringCollection
    Friend m_sAttributeNameIndex As Integer()
    Friend m_bUseAttribute As Boolean
    Friend m_bUseLabelRollover As Boolean
    Friend m_bCreateCentroids As Boolean = False
    Friend m_bCentroidsAsMultiGeom As Boolean = False
    Friend m_bCentroidsAtHeight As Boolean = False
    Friend m_bPlacemarksInFolder As Boolean = False
    Friend m_bCentroidsVisible As Boolean = False
    Friend m_bPointChanged As Boolean = False
    Friend m_bLabelChanged As Boolean = False
    Friend m_bUseMapColors As Boolean = True
    Friend m_bCreateRollover As Boolean = False
    Friend m_bUseMapSymbols As Boolean = False
    ''' <summary>
    ''' Default point icon and scale. The rollover pair below starts with the same icon at the
    ''' larger scale of 1.0.
    ''' </summary>
    Public m_PointStyle As String = "http://maps.google.com/mapfiles/kml/pushpin/ylw-pushpin.png"
    Public m_PointSize As Double = 0.8
    Public m_RolloverPointStyle As String = "http://maps.google.com/mapfiles/kml/pushpin/ylw-pushpin.png"
    Public m_RolloverSize As Double = 1.0
    ''' <summary>
    ''' Color strings use the same eight-digit alpha, blue, green, red hex layout that KmlPolyStyle
    ''' builds, so FFFFFFFF is opaque white.
    ''' </summary>
    Public m_sRolloverColor As String = "FFFFFFFF"
    Friend m_LabelRolloverSize As Double = 1.2
    Friend m_LabelSize As Double = 1.0
    Friend m_LabelColor As String = "FFFFFFFF"
    Friend m_LabelRolloverColor As String = "FFFFFFFF"
    Friend m_bWasSorted As Boolean = False
    Friend m_sUnits As String
    Friend m_bIsMetric As Boolean = True
    Friend m_lOffsetFactor As Long
    Friend m_bSortFeatures As Boolean = False
    Friend m_bUseMapSymbology As Boolean = True
    Friend m_cSortedCollection As Microsoft.VisualBasic.Collection
    Friend m_dTempValue As Double
    ''' <summary>
    ''' Declared as Object even though it holds a Boolean default, like the balloon and organization
    ''' fields below that hold strings. Reading any of these into a typed variable needs a
    ''' conversion.
    ''' </summary>
    Friend m_bSaveAsKml As Object = True
    ''' <summary>
    ''' The export scope starts as all features, with the selected-only and view-only options
    ''' switched off.
    ''' </summary>
    Friend m_bExportAll As Boolean = True
    Friend m_bExportSelected As Boolean = False
    Friend m_bExportView As Boolean = False
    Friend m_iSelectionArray() As Integer
    Friend m_sBalloonStyle As Object = "default"
    Friend m_sOrganizationName As Object = "LorvoBex"
    Friend m_sOrgWebsite As Object = "http://www.kmlwriter.example"
    Friend m_sOrgIconUrl As Object = "http://kmlwriter.example/Documents/logo_2.png"
    Friend m_sOrgHeaderUrl As Object = "http://kmlwriter.example/Documents/banner.gif"
    Friend m_sAdditionalInfoUrl As Object = "http://www.kmlwriter.example"
    Friend m_bExtrude As Boolean = True
    Friend m_bTessellate As Boolean = True
    ''' <summary>
    ''' String forms of the two flags above, in the "1"/"0" style of KmlPolyStyle.FillCode. Nothing
    ''' in this class keeps each pair in step, so changing one side needs the matching change to the
    ''' other.
    ''' </summary>
    Friend m_sExtrude As String = "1"
    Friend m_sTessellate As String = "1"
    Friend m_bIsPoint As Boolean
    Friend m_bFolderOpen As Boolean = False
    Friend m_bFolderLocked As Boolean = False
    Friend m_bFeatureContainer As Boolean = False
    Friend m_bDocOpen As Boolean = False
    Friend m_bDocLocked As Boolean = False
    Friend m_bOrganizeByFolderAttribute As Boolean = False
    Friend m_bOrderFolders As Boolean = False
    Friend m_bMakeEditable As Boolean = False
End Class
