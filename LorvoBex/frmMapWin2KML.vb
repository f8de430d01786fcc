' Exports point features of a shapefile layer to KML placemarks, either from the user's selection
' or in a feature-sorted order. Both export routines read their settings, the shapefile and the
' feature ids from _currentKml, and they write into the KML document held in m_KML. Each routine
' starts a new document node. Then, for every feature, it builds a placemark whose name,
' description and snippet come from attributes, adds the point geometry, files the placemark into
' a folder and registers its style. When folders are organized by attribute, they are attached to
' the document only after the loop ends, and each routine finishes with Cleanup.
Option Strict Off

Imports System.Io
Imports System.Xml
Imports Microsoft.VisualBasic
Imports System.Environment

Partial Public Class frmMapWin2KML
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' Shown and sized by each export routine; its maximum is set before the loop and advanced once
    ''' per exported feature.
    ''' </summary>
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    ''' <summary>
    ''' Its caption is read as state by the export routines: when it reads "Show All",
    ''' RestoreMainView runs before features are written.
    ''' </summary>
    Friend WithEvents btnShowSelected As System.Windows.Forms.Button
#End Region

#Region " Variables "
    ''' <summary>
    ''' KML builder that both export routines append document, folder and placemark nodes to.
    ''' </summary>
    Private m_KML As GeoKML
    Private m_GeoRss As Fenvidor.GeoRss
    ''' <summary>
    ''' Holds the export settings and data each routine reads: the shapefile, the selection array or
    ''' sorted collection, the attribute column indexes (where -1 means none) and the document and
    ''' folder open/locked flags.
    ''' </summary>
    Private _currentKml As kmlUtil
    Friend WithEvents mnuExport As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSaveAs As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSaveAndLoad As System.Windows.Forms.MenuItem
    Private m_oNamedImage As Shp2EIconManager.BitmapViewer.NamedImage
    Private m_oNamedRolloverImage As Shp2EIconManager.BitmapViewer.NamedImage

#End Region

#Region " Windows Form Designer generated code "

    Friend WithEvents btnUnselectAll2 As System.Windows.Forms.Button
    Friend WithEvents grpFolderOptions As System.Windows.Forms.GroupBox
    Friend WithEvents chkFolderLocked As System.Windows.Forms.CheckBox
    Friend WithEvents chkFolderOpen As System.Windows.Forms.CheckBox
    Friend WithEvents chkDocLocked As System.Windows.Forms.CheckBox
    Friend WithEvents chkDocOpen As System.Windows.Forms.CheckBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents cboFolderField As System.Windows.Forms.ComboBox
    Friend WithEvents lblFolderField As System.Windows.Forms.Label
    Friend WithEvents chkOrderFolders As System.Windows.Forms.CheckBox
    Friend WithEvents mnuMakeEditable As System.Windows.Forms.MenuItem
    Friend WithEvents BatchFiles As frmBatch

    Private components As System.ComponentModel.IContainer
    Friend WithEvents StatusBar1 As System.Windows.Forms.StatusBar
    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCheckWindingOrder As System.Windows.Forms.MenuItem
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents btnLoad As System.Windows.Forms.Button
    Friend WithEvents txtKmlLayerName As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtOpacity As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents cboAltitudeMode As System.Windows.Forms.ComboBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents cboFeatureName As System.Windows.Forms.ComboBox
    Friend WithEvents tvAttributes As System.Windows.Forms.TreeView
    Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage4 As System.Windows.Forms.TabPage
    Friend WithEvents lblSearchFor As System.Windows.Forms.Label
    Friend WithEvents txtQueryString As System.Windows.Forms.TextBox
    Friend WithEvents btnZoomToSelected As System.Windows.Forms.Button
    Friend WithEvents btnSearch As System.Windows.Forms.Button
    Friend WithEvents DataGrid1 As System.Windows.Forms.DataGrid
    Friend WithEvents grpKmlOptions As System.Windows.Forms.GroupBox
    Friend WithEvents lblPercentSymbol As System.Windows.Forms.Label
    Friend WithEvents grp3dOptions As System.Windows.Forms.GroupBox
    Friend WithEvents grpSelectAttributes As System.Windows.Forms.GroupBox
    Friend WithEvents ColumnContextMenu As System.Windows.Forms.ContextMenu
    Friend WithEvents SortDescending As System.Windows.Forms.MenuItem
    Friend WithEvents SortAscending As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFormOnTop As System.Windows.Forms.MenuItem
    Friend WithEvents btnLoadTable As System.Windows.Forms.Button
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents StatusBarPanel1 As System.Windows.Forms.StatusBarPanel
    Friend WithEvents mnuHelp As System.Windows.Forms.MenuItem
    Friend WithEvents mnuAbout As System.Windows.Forms.MenuItem
    Friend WithEvents tabProjection As System.Windows.Forms.TabPage
    Friend WithEvents grpPointOptions As System.Windows.Forms.GroupBox
    Friend WithEvents chkRollOver As System.Windows.Forms.CheckBox
    Friend WithEvents lblSelectedPointStyle As System.Windows.Forms.Label
    Friend WithEvents lblRolloverColor As System.Windows.Forms.Label
    Friend WithEvents btnRolloverColor As System.Windows.Forms.Button
    Friend WithEvents ColorDialog1 As System.Windows.Forms.ColorDialog
    Friend WithEvents txtSize As System.Windows.Forms.TextBox
    Friend WithEvents txtRollOverSize As System.Windows.Forms.TextBox
    Friend WithEvents mnuSort As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem3 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFile As System.Windows.Forms.MenuItem
    Friend WithEvents mnuClose As System.Windows.Forms.MenuItem
    Friend WithEvents chkUseMapColors As System.Windows.Forms.CheckBox
    Friend WithEvents MenuItem2 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem5 As System.Windows.Forms.MenuItem


#End Region

#Region "Exporting as a WinMapFeature"
    ' Method for exporting KML:
    ' 1. Create a <placemark> element
    ' 2. Add Name, Style and Description id appropriate
    ' 3. Extract <Point> or <LineString> or <Polygon> elements and add to placemark
    Private Sub SelectedWinMapPoint(ByVal sorted As Boolean)
        ' When sorted is True, SortSelected reorders the selection before the loop; the progress
        ' bar maximum is read from the selection length before that call runs.
        Dim iFid As Integer
        Dim j As Integer
        Dim m_sFName As String
        Dim m_sFeatureName As String = ""
        Dim m_sFeatureDescr As String = ""
        Dim m_snippetText As String = ""

        Dim m_xmlPlacemark As XmlNode
        Dim m_xmlFolderNode As XmlNode
        Dim m_shp As MapWinGIS.IShape
        Dim sFolderAtt As String = ""
        iFid = 0
        m_iEvalFeatureCount = 0
        ProgressBar1.Visible = True
        ' Maximum equals the selection count and the loop reports j + 1, so the bar reaches its
        ' maximum on the last feature; for 3 selected ids the reported values are 1, 2 and 3.
        ProgressBar1.Maximum = _currentKml.m_iSelectionArray.Length
        ProgressBar1.Minimum = 0

        ' Every placemark of this run is placed under the document node returned here, either
        ' directly or through an attribute folder.
        m_xmlFolderNode = m_KML.AddDocument(m_KML.KmlNode, _currentKml.m_bDocOpen, _currentKml.m_bDocLocked, _currentKml.m_sKmlLayerName)
        If btnShowSelected.Text = "Show All" Then
            RestoreMainView()
        End If

        m_iEvalFeatureCount = 0
        ' Sorting happens after the document is created and before any ids are read, so the loop
        ' walks the reordered m_iSelectionArray.
        If sorted Then
            SortSelected()
        End If
        For j = 0 To _currentKml.m_iSelectionArray.Length - 1
            iFid = _currentKml.m_iSelectionArray(j)
            ' Selection entries are shape indexes into the shapefile; the same value is the row
            ' index for every attribute lookup and becomes the placemark id passed as text.
            m_shp = _currentKml.m_sf.Shape(iFid)

            ' Description text comes from GetAttributeString only when m_bUseAttribute is set;
            ' otherwise the placemark gets an empty description.
            If _currentKml.m_bUseAttribute Then
                m_sFName = GetAttributeString(iFid)
            Else

                m_sFName = ""
            End If
            ' An index of -1 means no name column was chosen, so the placemark name is left empty
            ' rather than looked up; the snippet index below follows the same rule.
            If _currentKml.m_iFeatureNameIndex = -1 Then
                m_sFeatureName = ""
            Else
                m_sFeatureName = GetAttribute(_currentKml.m_iFeatureNameIndex, iFid)
            End If

            If _currentKml.m_iSnippetNameIndex = -1 Then
                m_snippetText = ""
            Else
                m_snippetText = GetAttribute(_currentKml.m_iSnippetNameIndex, iFid)

            End If
            ' Features whose folder attribute is empty are grouped in a folder named "No Value"
            ' instead of an unnamed one.
            If _currentKml.m_bOrganizeByFolderAttribute Then
                sFolderAtt = GetAttribute(_currentKml.m_iFolderAttributeIndex, iFid)
                If sFolderAtt.Length = 0 Then
                    sFolderAtt = "No Value"
                End If
            End If

            ' The placemark is created first with its text fields; ExtractPoint then fills in the
            ' point geometry for this shape before the node is placed in a folder.
            m_xmlPlacemark = m_KML.CreatePlacemark(m_sFeatureName, m_sFName, iFid.ToString, m_snippetText, True, False)
            ExtractPoint(m_xmlPlacemark, m_shp, iFid)
            If _currentKml.m_bOrganizeByFolderAttribute Then
                ' The target folder is chosen by the attribute value in sFolderAtt, and the folder
                ' open/locked flags are passed along with the placemark.
                m_KML.AddPlacemarkToFeatureFolder(m_xmlPlacemark, m_xmlFolderNode, sFolderAtt, _currentKml.m_bFolderOpen, _currentKml.m_bFolderLocked)
            Else
                m_KML.AddPlacemark(m_xmlPlacemark, m_xmlFolderNode)

            End If

            ' Style registration takes the feature id and the placemark node that has already been
            ' added to its folder.
            RegisterPointStyle(iFid, m_xmlPlacemark, False)
            MoveProgressBar(ProgressBar1, j + 1, _currentKml.m_sf.Filename, False)
            m_sFName = ""
            m_sFeatureName = ""
            ' Without a valid license the loop is cut short. In demo mode the count rises after
            ' each written placemark and the loop exits when it reaches 500, so at most 500
            ' placemarks are exported. Otherwise the loop exits after the first placemark, giving
            ' a one-feature export.
            If m_bValidLicense = False Then

                If m_bLicenseIsDemo = True Then
                    m_iEvalFeatureCount += 1
                    If m_iEvalFeatureCount = 500 Then
                        Exit For
                    End If
                Else
                    Exit For
                End If
            End If
            m_shp = Nothing
        Next
        ' Attribute folders collected during the loop are attached to the document here, ordered
        ' or not according to m_bOrderFolders.
        If _currentKml.m_bOrganizeByFolderAttribute Then
            m_KML.AttachFolders(_currentKml.m_bOrderFolders)
        End If
        ' Reached after the last feature and also after an early exit caused by the license limit.
        Cleanup()
    End Sub

    Private Sub SortedWinMapPoint()
        ' SortDataByFeature runs first so that m_cSortedCollection is filled before the loop reads
        ' it; this routine walks that collection instead of the selection array.
        SortDataByFeature()

        Dim i As Integer
        Dim iFid As Integer
        Dim m_sFName As String
        Dim m_sFeatureName As String = ""

        Dim m_xmlPlacemark As XmlNode
        Dim m_FolderXmlNode As XmlNode
        Dim m_snippetText As String
        Dim m_shp As MapWinGIS.IShape
        Dim sFolder As String = ""
        ProgressBar1.Visible = True
        ' Unlike the selection export, the maximum here is the shapefile's total shape count, not
        ' the number of ids being exported.
        ProgressBar1.Maximum = _currentKml.m_sf.NumShapes
        ProgressBar1.Minimum = 0

        ' As in the selection export, a fresh document node is created for this run and receives
        ' every placemark directly or through attribute folders.
        m_FolderXmlNode = m_KML.AddDocument(m_KML.KmlNode, _currentKml.m_bDocOpen, _currentKml.m_bDocLocked, _currentKml.m_sKmlLayerName)
        If btnShowSelected.Text = "Show All" Then
            RestoreMainView()
        End If
        m_iEvalFeatureCount = 0
        ' The collection is 1-based, so i runs from 1 to Count, and each item is converted to an
        ' integer shape index with CInt.
        For i = 1 To _currentKml.m_cSortedCollection.Count
            iFid = CInt(_currentKml.m_cSortedCollection.Item(i))
            m_shp = _currentKml.m_sf.Shape(iFid)
            ' Name, description and snippet are resolved exactly as in the selection export, with
            ' -1 indexes giving empty text.
            If _currentKml.m_bUseAttribute Then
                m_sFName = GetAttributeString(iFid)
            Else
                m_sFName = ""
            End If
            If _currentKml.m_iFeatureNameIndex = -1 Then
                m_sFeatureName = ""
            Else
                m_sFeatureName = GetAttribute(_currentKml.m_iFeatureNameIndex, iFid)
            End If

            If _currentKml.m_iSnippetNameIndex = -1 Then
                m_snippetText = ""
            Else
                m_snippetText = GetAttribute(_currentKml.m_iSnippetNameIndex, iFid)
            End If
            If _currentKml.m_bOrganizeByFolderAttribute Then
                ' An empty folder attribute sends the feature to the "No Value" folder, matching
                ' the selection export.
                sFolder = GetAttribute(_currentKml.m_iFolderAttributeIndex, iFid)
                If sFolder.Length = 0 Then
                    sFolder = "No Value"
                End If
            End If

            m_xmlPlacemark = m_KML.CreatePlacemark(m_sFeatureName, m_sFName, iFid.ToString, m_snippetText, True, False)

            ExtractPoint(m_xmlPlacemark, m_shp, iFid)
            If _currentKml.m_bOrganizeByFolderAttribute Then
                m_KML.AddPlacemarkToFeatureFolder(m_xmlPlacemark, m_FolderXmlNode, sFolder, _currentKml.m_bFolderOpen, _currentKml.m_bFolderLocked)
            Else

                m_KML.AddPlacemark(m_xmlPlacemark, m_FolderXmlNode)
            End If

            RegisterPointStyle(iFid, m_xmlPlacemark, False)
            ' Progress is reported as i + 1 against the NumShapes maximum, passing the shapefile
            ' name along for display.
            MoveProgressBar(ProgressBar1, i + 1, _currentKml.m_sf.Filename, False)
            m_sFName = ""
            m_sFeatureName = ""
            ' Same license limit as the selection export: at most 500 placemarks in demo mode, and
            ' only one otherwise.
            If m_bValidLicense = False Then
                If m_bLicenseIsDemo = True Then
                    m_iEvalFeatureCount += 1
                    If m_iEvalFeatureCount = 500 Then
                        Exit For
                    End If
                Else
                    Exit For
                End If
            End If
            m_shp = Nothing
        Next

        ' Folders built from the attribute are attached only after the loop, as in the selection
        ' export, followed by Cleanup.
        If _currentKml.m_bOrganizeByFolderAttribute Then
            m_KML.AttachFolders(_currentKml.m_bOrderFolders)
        End If
        Cleanup()
    End Sub

#End Region

End Class
