' Copies this form's settings into the shared _currentKml settings object, builds a KML document
' from the loaded shapefile, saves it and can open it in Google Earth either directly or through a
' generated network-link file. StartRoutine must run first: through WriteKmlFile it creates m_KML
' and picks a polygon, point or polyline writer, and only then can SaveFile write m_KML to disk.
' Any messages the writers gather in m_sErrorList are shown after the write. The same form also
' loads a shapefile and fills DataGrid1 with its attribute table. Text search and row-header
' clicks in that grid select the matching shapes on the map.
#Region "Imports"
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Data
Imports System.Xml
Imports System
Imports System.IO
Imports System.Collections
Imports System.Collections.Specialized
Imports System.Math
Imports MapWinGIS
#End Region

Partial Public Class frmMapWin2KML
	Inherits System.Windows.Forms.Form

	''' <summary>
	''' The sender check means only this menu item flips the state. The menu check mark and
	''' m_bCheckWindingOrder are always set together, so they stay in step.
	''' </summary>
	Private Sub mnuCheckWindingOrder_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuCheckWindingOrder.Click
		If sender Is mnuCheckWindingOrder Then
			If Not mnuCheckWindingOrder.Checked Then
				mnuCheckWindingOrder.Checked = True
				_currentKml.m_bCheckWindingOrder = True
			Else
				mnuCheckWindingOrder.Checked = False
				_currentKml.m_bCheckWindingOrder = False
			End If
		End If
	End Sub

	''' <summary>
	''' Returns True once WriteKmlFile has run without an exception. It returns False, and the
	''' callers then skip saving, when the projection is blank, when a current-view export finds no
	''' features, or when any step throws; a throw is reported in a message box.
	''' </summary>
	Private Function StartRoutine() As Boolean
		m_sErrorList = ""
		Dim myKmlUtil As New kmlUtil

		Try

			'If the Shapefile Projection is empty, call the RaiseAlert()
			If Trim(_currentKml.m_sfProjection) = "" Then

				RaiseAlert()

				Return False

			End If
			' Reprojection is skipped only when the trimmed source projection text matches the
			' target string exactly; any textual difference, even in spacing inside the string,
			' turns reprojection on.
			If Trim(_currentKml.m_sfProjection) = _currentKml._targetProjection Then

				_currentKml.m_bReproject = False

			Else

				_currentKml.m_bReproject = True

			End If
			' The array bound of 1 gives two style slots, indices 0 and 1. Resetting the count
			' makes each run start its style list afresh.
			_currentKml.m_Styles = New KmlPolyStyle(1) {}

			_currentKml.m_iArrayCount = 0

			' The size boxes are parsed as one block with a silent catch. If the second box holds
			' "abc", m_PointSize is already set but the rollover and label sizes and m_bIsPoint
			' keep their earlier values.
			Try
				_currentKml.m_PointSize = CType(txtSize.Text, Double)
				_currentKml.m_RolloverSize = CType(txtRollOverSize.Text, Double)
				_currentKml.m_LabelRolloverSize = CDbl(txtLabelRolloverSize.Text)
				_currentKml.m_LabelSize = CDbl(txtLabelSize.Text)
				_currentKml.m_bIsPoint = True
			Catch ex As Exception

			End Try


			' Both an empty box and the "--Select Attribute--" placeholder mean no attribute: the
			' name is blank and the index is -1. Otherwise SetFieldIndex resolves the index from
			' the name, and the snippet and folder boxes below follow the same pattern.
			If cboFeatureName.Text = "" Then
				_currentKml.m_sFeatureName = ""
				_currentKml.m_iFeatureNameIndex = -1
			Else
				If cboFeatureName.Text = "--Select Attribute--" Then
					_currentKml.m_sFeatureName = ""
					_currentKml.m_iFeatureNameIndex = -1
				Else
					_currentKml.m_sFeatureName = cboFeatureName.Text


					_currentKml.m_iFeatureNameIndex = SetFieldIndex(_currentKml.m_sFeatureName)


				End If

			End If

			If cboSnippet.Text = "" Then
				_currentKml.m_sSnippetName = ""
				_currentKml.m_iSnippetNameIndex = -1
			Else
				If cboSnippet.Text = "--Select Attribute--" Then
					_currentKml.m_sSnippetName = ""
					_currentKml.m_iSnippetNameIndex = -1
				Else
					_currentKml.m_sSnippetName = cboSnippet.Text
					_currentKml.m_iSnippetNameIndex = SetFieldIndex(_currentKml.m_sSnippetName)
				End If
			End If
			' Organising by folder attribute is switched on only when a real attribute is chosen,
			' never for the placeholder.
			If cboFolderField.Text = "" Then
				_currentKml.m_sFolderAttribute = ""
				_currentKml.m_iFolderAttributeIndex = -1
				_currentKml.m_bOrganizeByFolderAttribute = False
			Else
				If cboFolderField.Text = "--Select Attribute--" Then
					_currentKml.m_sFolderAttribute = ""
					_currentKml.m_iFolderAttributeIndex = -1
					_currentKml.m_bOrganizeByFolderAttribute = False
				Else
					_currentKml.m_sFolderAttribute = cboFolderField.Text
					_currentKml.m_iFolderAttributeIndex = SetFieldIndex(_currentKml.m_sFolderAttribute)
					_currentKml.m_bOrganizeByFolderAttribute = True
				End If

			End If

			_currentKml.m_sFeatureIndexName = "FID"
			_currentKml.m_sBalloonStyle = lblSelectedTemplate.Text
			_currentKml.m_sOrganizationName = txtOrganization.Text
			_currentKml.m_sOrgWebsite = txtOrgWebSite.Text
			_currentKml.m_sOrgIconUrl = txtOrgIconUrl.Text
			_currentKml.m_sOrgHeaderUrl = txtHeaderUrl.Text
			_currentKml.m_sAdditionalInfoUrl = txtAdditionalInfoUrl.Text
			' m_sAttributeName is replaced only when some nodes are checked, and
			' RecordCheckedNodes then fills it. With nothing checked, the earlier collection stays
			' as it was.
			_currentKml.m_bUseAttribute = AreNodesChecked()
			If _currentKml.m_bUseAttribute Then
				_currentKml.m_sAttributeName = New StringCollection
				RecordCheckedNodes()
			End If

			_currentKml.m_bUseMapSymbology = chkUseMapColors.Checked
			_currentKml.m_bUseMapSymbols = chkUseMapSymbols.Checked
			_currentKml.m_bUseLabelRollover = chkRollOver.Checked
			_currentKml.m_bCreateCentroids = chkCreateCentroid.Checked
			_currentKml.m_bCentroidsAsMultiGeom = False
			' The height flag for centroids is updated only while centroid creation is on;
			' otherwise it keeps its previous value.
			If _currentKml.m_bCreateCentroids Then
				If chkCreateCentroid.Checked Then
					_currentKml.m_bCentroidsAtHeight = chkLabelsAtHeight.Checked
				End If
			End If
			_currentKml.m_bFill = chkFillPolygons.Checked

			' Extrude and tessellate are kept both as flags and as "0"/"1" text, which is the form
			' KML element values take.
			_currentKml.m_bExtrude = chkExtrude.Checked
			If Not _currentKml.m_bExtrude Then
				_currentKml.m_sExtrude = "0"
			Else
				_currentKml.m_sExtrude = "1"
			End If
			_currentKml.m_bTessellate = chkTessellate.Checked
			If Not _currentKml.m_bTessellate Then
				_currentKml.m_sTessellate = "0"
			Else
				_currentKml.m_sTessellate = "1"
			End If

			' The height field index falls back to 0 and is only looked up when the attribute
			' radio button is chosen. If no height radio button is checked, all three height flags
			' keep their earlier values.
			_currentKml.m_FieldIndexForHeight = 0

			If rdoZVals.Checked = True Then
				_currentKml.m_bUseZ = True
				_currentKml.m_bUseInput = False
				_currentKml.m_bUseAttributeForHeight = False

			ElseIf rdoInput.Checked = True Then
				_currentKml.m_bUseZ = False
				_currentKml.m_bUseInput = True
				_currentKml.m_bUseAttributeForHeight = False
			ElseIf rdoAttribute.Checked Then
				_currentKml.m_bUseZ = False
				_currentKml.m_bUseInput = False
				_currentKml.m_bUseAttributeForHeight = True
				_currentKml.m_FieldIndexForHeight = SetFieldIndex(cboAltitudeAttributeField.Text)
			End If

			' An empty height box means 0. Non-numeric height or opacity text throws here, which
			' jumps to the outer catch and aborts the run before any KML is built.
			If txtHeight.Text = "" Then
				_currentKml.m_Height = 0

			Else

				_currentKml.m_Height = CType(txtHeight.Text, Double)

			End If
			_currentKml.m_Opacity = CType(txtOpacity.Text, Integer)
			' The display names map to the KML altitudeMode keywords. Text that matches none of
			' them leaves m_AltitudeMode unchanged.
			Select Case cboAltitudeMode.Text
				Case "Absolute"
					_currentKml.m_AltitudeMode = "absolute"
				Case "Clamped To Ground"
					_currentKml.m_AltitudeMode = "clampedToGround"
				Case "Relative To Ground"
					_currentKml.m_AltitudeMode = "relativeToGround"

			End Select
			_currentKml.m_sUnits = cboUnits.Text
			' Feet clear m_bIsMetric; any other unit sets it back.
			If _currentKml.m_sUnits = "feet" Then
				_currentKml.m_bIsMetric = False
			Else
				_currentKml.m_bIsMetric = True
			End If
			_currentKml.m_sKmlLayerName = txtKmlLayerName.Text

			'folder/document settings

			_currentKml.m_bFolderOpen = chkFolderOpen.Checked
			_currentKml.m_bFolderLocked = chkFolderLocked.Checked
			_currentKml.m_bDocOpen = chkDocOpen.Checked
			_currentKml.m_bDocLocked = chkDocLocked.Checked
			_currentKml.m_bOrderFolders = chkOrderFolders.Checked

			' For a current-view export, the shapes inside the map extents are collected into
			' m_iSelectionArray, with rdoWithin passed as the third argument. If none are found,
			' the user is told and the run stops before WriteKmlFile.
			_currentKml.m_bExportAll = rdoExportAll.Checked
			_currentKml.m_bExportView = rdoExportCurrentView.Checked
			_currentKml.m_bExportSelected = rdoExportSelected.Checked

			If _currentKml.m_bExportView Then
				Dim sucess As Boolean = Utilities.SelectShapefileShapesByExtents(_currentKml.m_sf, _currentKml.m_iSelectionArray, rdoWithin.Checked)
				If Not sucess Then
					MessageBox.Show("There are no features in the current view", "No Features", MessageBoxButtons.OK, MessageBoxIcon.Information)
					Return False
				End If
			End If
			WriteKmlFile()
			' A non-empty error list is shown in a non-modal window, but the run still counts as a
			' success, so saving goes ahead.
			If m_sErrorList.Length > 0 Then
				Dim f As New frmOutputErrors
				f.RichTextBox1.Text = m_sErrorList
				f.Show()
			End If
			Return True

		Catch ex As Exception

			MessageBox.Show(ex.Message, "Error in Primary Execution", MessageBoxButtons.OK, MessageBoxIcon.Error)

		End Try

		Return False
	End Function

	''' <summary>
	''' Starts from a new, empty GeoKML each time. The writer is chosen by geometry family, then by
	''' the sort flag, then by export mode. A shapefile type outside the three families leaves m_KML
	''' empty.
	''' </summary>
	Private Sub WriteKmlFile()

		'Create new file and add to kml file
		m_KML = New GeoKML

		'write kml polygons
		If _currentKml.m_sf.ShapefileType = ShpfileType.SHP_POLYGON Or _
		_currentKml.m_sf.ShapefileType = ShpfileType.SHP_POLYGONZ Or _
		_currentKml.m_sf.ShapefileType = ShpfileType.SHP_POLYGONM Then

			' Polygons have no GeoRSS branch, so m_bSaveAsKml is not consulted here.
			If _currentKml.m_bSortFeatures = True Then
				If _currentKml.m_bExportView Then
					SelectedWinMapPolygon(True)
				ElseIf _currentKml.m_bExportSelected Then
					' For a selected-shapes export, the current map selection is recorded into
					' m_iSelectionArray and cleared. The writer then runs, and the selection is
					' restored afterwards. Every selected-export branch below repeats this
					' bracket.
					Dim bSaveExisting As Boolean = Utilities.RecordSelectedShapesAndClear(_currentKml.m_iSelectionArray)
					SelectedWinMapPolygon(True)
					Utilities.RePopulateSelectedShapes(_currentKml.m_iSelectionArray)
				Else
					SortedWinMapPolygon()
				End If
			Else
				If _currentKml.m_bExportView Then
					SelectedWinMapPolygon(False)
				ElseIf _currentKml.m_bExportSelected Then
					Dim bSaveExisting As Boolean = Utilities.RecordSelectedShapesAndClear(_currentKml.m_iSelectionArray)
					SelectedWinMapPolygon(False)
					Utilities.RePopulateSelectedShapes(_currentKml.m_iSelectionArray)
				Else
					WinMapPolygon()
				End If
			End If
		'write kml points
		ElseIf _currentKml.m_sf.ShapefileType = ShpfileType.SHP_POINT Or _
			_currentKml.m_sf.ShapefileType = ShpfileType.SHP_POINTZ Or _
			_currentKml.m_sf.ShapefileType = ShpfileType.SHP_POINTM Or _
			_currentKml.m_sf.ShapefileType = ShpfileType.SHP_MULTIPOINT Or _
			_currentKml.m_sf.ShapefileType = ShpfileType.SHP_MULTIPOINTZ Or _
			_currentKml.m_sf.ShapefileType = ShpfileType.SHP_MULTIPOINTM Then

			If _currentKml.m_bSortFeatures = True Then
				' For points, and for polylines below, a false m_bSaveAsKml sends the work to the
				' GeoRSS writer whatever the export mode is.
				If _currentKml.m_bSaveAsKml Then
					If _currentKml.m_bExportView Then
						SelectedWinMapPoint(True)
					ElseIf _currentKml.m_bExportSelected Then
						Dim bSaveExisting As Boolean = Utilities.RecordSelectedShapesAndClear(_currentKml.m_iSelectionArray)
						SelectedWinMapPoint(True)
						Utilities.RePopulateSelectedShapes(_currentKml.m_iSelectionArray)
					Else
						SortedWinMapPoint()
					End If
				Else
					PointGeoRss()
				End If
			Else
				If _currentKml.m_bSaveAsKml Then
					If _currentKml.m_bExportView Then
						SelectedWinMapPoint(False)
					ElseIf _currentKml.m_bExportSelected Then
						Dim bSaveExisting As Boolean = Utilities.RecordSelectedShapesAndClear(_currentKml.m_iSelectionArray)
						SelectedWinMapPoint(False)
						Utilities.RePopulateSelectedShapes(_currentKml.m_iSelectionArray)
					Else
						WinMapPoint()
					End If
				Else
					PointGeoRss()
				End If
			End If

		'write polylines
		ElseIf _currentKml.m_sf.ShapefileType = ShpfileType.SHP_POLYLINE Or _
	_currentKml.m_sf.ShapefileType = ShpfileType.SHP_POLYLINEZ Or _
	_currentKml.m_sf.ShapefileType = ShpfileType.SHP_POLYLINEM Then

			If _currentKml.m_bSortFeatures = True Then
				If _currentKml.m_bSaveAsKml Then
					If _currentKml.m_bExportView Then
						SelectedWinMapPolyline(True)
					ElseIf _currentKml.m_bExportSelected Then
						Dim bSaveExisting As Boolean = Utilities.RecordSelectedShapesAndClear(_currentKml.m_iSelectionArray)
						SelectedWinMapPolyline(True)
						Utilities.RePopulateSelectedShapes(_currentKml.m_iSelectionArray)
					Else
						SortedWinMapPolyline()
					End If
				Else
					PolylineGeoRss()
				End If
			Else
				If _currentKml.m_bSaveAsKml Then
					If _currentKml.m_bExportView Then
						SelectedWinMapPolyline(False)
					ElseIf _currentKml.m_bExportSelected Then
						Dim bSaveExisting As Boolean = Utilities.RecordSelectedShapesAndClear(_currentKml.m_iSelectionArray)
						SelectedWinMapPolyline(False)
						Utilities.RePopulateSelectedShapes(_currentKml.m_iSelectionArray)
					Else
						WinMapPolyline()
					End If
				Else
					PolylineGeoRss()
				End If
			End If
		End If
	End Sub

	''' <summary>
	''' After a successful build, the save dialog is shown and the form closes. If the user cancels
	''' the dialog, nothing is written but the form still closes.
	''' </summary>
	Private Sub btnExport_Click_1(ByVal sender As Object, ByVal e As System.EventArgs)

		If Not StartRoutine() Then Exit Sub
		SaveFile()
		Me.Close()
	End Sub

	''' <summary>
	''' The file opened in Google Earth is whatever m_sFilePath holds after SaveFile. If the user
	''' cancels the save dialog, that is the earlier path. The form closes whether or not Google
	''' Earth accepts the file.
	''' </summary>
	Private Sub btnLoadInGE_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
		If Not StartRoutine() Then Exit Sub
		SaveFile()
		Dim googleEarth As New EARTHLib.KHInterface
		Try
			googleEarth.OpenFile(_currentKml.m_sFilePath)
		Catch ex As Exception
			MessageBox.Show("Google Earth is not ready to load a file." & Chr(13) & "Try again once Google Earth is Open", "Loading Google Earth", MessageBoxButtons.OK)
		End Try
		Me.Close()
	End Sub
	''' <summary>
	''' Writes a _Link.kml network link with flyToView set to 1 and opens that link instead of the
	''' data file. The form stays open so the reload button can be used later. m_bLinkLoaded is set
	''' only when opening succeeds.
	''' </summary>
	Private Sub btnLoadLink_Click(ByVal sender As Object, ByVal e As System.EventArgs)


		If Not StartRoutine() Then Exit Sub

		SaveFile()
		Dim googleEarth As New EARTHLib.KHInterface
		Try
			CreateNetworkLink(_currentKml.m_sKmlLayerName, _currentKml.m_sFilePath, True)
			googleEarth.OpenFile(_currentKml.m_sFilePath.Replace(".kml", "_Link.kml"))
			_currentKml.m_bLinkLoaded = True
		Catch ex As Exception
			MessageBox.Show("Google Earth is not ready to load a file." & Chr(13) & "Try again once Google Earth is Open", "Loading Google Earth", MessageBoxButtons.OK)
		End Try

	End Sub
	''' <summary>
	''' Rebuilds the KML and overwrites the file at the existing m_sFilePath without asking for a
	''' path. It rewrites the link with flyToView set to 0 so Google Earth refreshes without moving
	''' the view. An empty m_sFilePath makes creating the link file throw, and the generic message
	''' is shown.
	''' </summary>
	Private Sub btnReloadLink_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
		If Not StartRoutine() Then Exit Sub
		Dim googleEarth As New EARTHLib.KHInterface
		Try
			CreateNetworkLink(_currentKml.m_sKmlLayerName, _currentKml.m_sFilePath, False)
			m_KML.SaveKml(_currentKml.m_sFilePath)
			googleEarth.OpenFile(_currentKml.m_sFilePath.Replace(".kml", "_Link.kml"))
			_currentKml.m_bLinkLoaded = True
		Catch ex As Exception
			MessageBox.Show("Google Earth is not ready to load a file." & Chr(13) & "Try again once Google Earth is Open", "Loading Google Earth", MessageBoxButtons.OK)
		End Try
	End Sub
	Private Sub btnLoad_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
		OpenShapefile()
	End Sub
	''' <summary>
	''' The link path is the data path with ".kml" replaced by "_Link.kml", so "C:\data\roads.kml"
	''' becomes "C:\data\roads_Link.kml". Replace is case-sensitive and changes every occurrence.
	''' The name and the href are escaped for XML special characters.
	''' </summary>
	Private Sub CreateNetworkLink(ByVal sName As String, ByVal sFile As String, ByVal FlyTo As Boolean)

		Dim linkfile As String = sFile.Replace(".kml", "_Link.kml")
		Dim flyToValue As String
		Dim sw As StreamWriter = File.CreateText(linkfile)
		If FlyTo Then

			flyToValue = "1"
		Else
			flyToValue = "0"

		End If

		' Chr(34) supplies the double quotes around the XML attribute values.
		sw.WriteLine("<?xml version=" & Chr(34) & "1.0" & Chr(34) & " encoding=" & Chr(34) & "UTF-8" & Chr(34) & "?>")
		sw.WriteLine("<kml xmlns=" & Chr(34) & "http://earth.google.com/kml/2.0" & Chr(34) & ">")
		sw.WriteLine("<NetworkLink>")
		sw.WriteLine("<name>" & System.Security.SecurityElement.Escape(sName) & "</name>")
		sw.WriteLine("<flyToView>" & flyToValue & "</flyToView>")
		sw.WriteLine("<Url>")
		sw.WriteLine("<href>" & System.Security.SecurityElement.Escape(sFile) & "</href>")
		sw.WriteLine("</Url>")
		sw.WriteLine("</NetworkLink>")

		sw.WriteLine("</kml>")
		sw.Close()

	End Sub
	''' <summary>
	''' The shapefile is loaded only when the user confirms the dialog with a non-empty path.
	''' </summary>
	Private Sub OpenShapefile()

		Dim OpenFileDialog1 As New OpenFileDialog
		OpenFileDialog1.Filter = "Shapefile (*.shp)|*.shp"
		OpenFileDialog1.FilterIndex = 2
		OpenFileDialog1.RestoreDirectory = True
		If OpenFileDialog1.ShowDialog() = DialogResult.OK Then
			Dim sPath As String = OpenFileDialog1.FileName

			If sPath.Length > 0 Then
				LoadShapefile(sPath)
			End If
		End If

	End Sub
	''' <summary>
	''' Stores the opened shapefile as the export source and proposes the file name without its
	''' extension as the layer name, so "C:\gis\parcels.shp" gives "parcels".
	''' </summary>
	Private Sub LoadShapefile(ByVal sPath As String)
		Dim sf As New Shapefile
		sf.Open(sPath)
		_currentKml.m_sf = sf
		txtKmlLayerName.Text = Path.GetFileNameWithoutExtension(sPath)
	End Sub

	''' <summary>
	''' m_sFilePath is cleared first, so a cancelled dialog leaves it empty. The extension and
	''' filter follow m_bSaveAsKml, and the suggested name is m_sfName plus that extension.
	''' </summary>
	Private Sub GetSaveFileInfo()
		_currentKml.m_sFilePath = ""

		Dim sPath As String
		Dim sExt As Object = ".kml"
		Dim SaveFileDialog1 As New SaveFileDialog
		If _currentKml.m_bSaveAsKml Then
			SaveFileDialog1.Filter = "kml file (*.kml)|*.kml"
		Else
			sExt = ".xml"
			SaveFileDialog1.Filter = "xml file (*.xml)|*.xml"
		End If
		SaveFileDialog1.FilterIndex = 2
		SaveFileDialog1.RestoreDirectory = True
		SaveFileDialog1.FileName = _currentKml.m_sfName & sExt
		If SaveFileDialog1.ShowDialog() = DialogResult.OK Then
			sPath = SaveFileDialog1.FileName
			If sPath.Length > 0 Then
				_currentKml.m_sFilePath = sPath
			End If
		End If

	End Sub
	''' <summary>
	''' Needs m_KML built by StartRoutine. On OK with a path, the KML is written and the path is
	''' recorded for the Google Earth buttons. On cancel, nothing is written and m_sFilePath keeps
	''' its old value.
	''' </summary>
	Private Sub SaveFile()
		Dim SaveFileDialog1 As New SaveFileDialog


		Dim sPath As String
		SaveFileDialog1.Filter = "kml file (*.kml)|*.kml"
		SaveFileDialog1.FilterIndex = 2
		SaveFileDialog1.RestoreDirectory = True
		If SaveFileDialog1.ShowDialog() = DialogResult.OK Then
			sPath = SaveFileDialog1.FileName
			If sPath.Length > 0 Then

				m_KML.SaveKml(sPath)

				_currentKml.m_sFilePath = sPath

			End If
		End If

	End Sub

	''' <summary>
	''' Clears the map selection, then makes a case-insensitive substring match through Like with
	''' "*" on both sides. Every column except column 0, FeatureID, is tested. Like pattern
	''' characters in the query keep their meaning, so "#" matches any digit. Matching rows are
	''' selected in the grid and added to the map by the shape index held in column 0.
	''' </summary>
	Private Sub btnSearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSearch.Click

		Dim bSelected As Boolean = False
		Dim cellValue As String
		Dim sSearch As String = txtQueryString.Text
		If sSearch = "" Then
			Exit Sub
		End If

		Dim dt As DataTable
		dt = DataGrid1.DataSource
		g_MW.View.SelectedShapes.ClearSelectedShapes()

		For rows As Integer = 0 To dt.Rows.Count - 1
			bSelected = False
			For columns As Integer = 1 To dt.Columns.Count - 1
				cellValue = DataGrid1.Item(rows, columns)
				If cellValue.ToLower Like ("*" & sSearch.ToLower & "*") Then

					bSelected = True

				Else

					' A non-matching cell unselects the row even after an earlier cell matched.
					' The row is reselected after the column loop when any cell matched, so in the
					' end only matching rows stay selected.
					DataGrid1.UnSelect(rows)
				End If
			Next
			If bSelected Then
				DataGrid1.Select(rows)
				g_MW.View.SelectedShapes.AddByIndex(DataGrid1.Item(rows, 0), g_MW.View.SelectColor)
				Dim t As DataTable = DataGrid1.DataSource
				' The caption is refreshed after each match, so the final count reflects all
				' matches.
				DataGrid1.CaptionText = g_MW.View.SelectedShapes.NumSelected & " of " & t.Rows.Count & " Selected"

			End If

		Next


	End Sub

	''' <summary>
	''' Returns False, leaving Table unassigned, if the user declines to rename a duplicate field.
	''' An accepted rename is saved into the shapefile's own table. The result has a FeatureID key
	''' column plus one column per field and one row per shape, and it installs a matching grid
	''' style.
	''' </summary>
	Private Function LoadTable(ByVal Shapefile As Shapefile, ByRef Table As DataTable) As Boolean
		' Track field names to avoid duplicate field names - classic VB will handle this by adding to a collection 
		' maybe a little less forgiving, but it works a lot better than DotNet default behaviour ... even if only
		' just for consistency
		Dim FieldNames As New Hashtable
		' Slot 0 holds FeatureID and slots 1 to NumFields hold the fields, so three fields use
		' indices 0 to 3.
		Dim ColumnStyle(Shapefile.NumFields) As DataGridTextBoxColumn
		Dim GridStyle As New DataGridTableStyle
		Dim i As Integer
		Dim fieldName As String

		' Map the field indices
		ProgressBar1.Visible = True
		ProgressBar1.Maximum = Shapefile.NumFields - 1
		ProgressBar1.Minimum = 0

		For i = 0 To Shapefile.NumFields - 1
			fieldName = Shapefile.Field(i).Name
			' FieldNames holds each name already accepted, so the second use of a name triggers
			' the rename prompt.
			If FieldNames.ContainsKey(fieldName) Then
				Dim newName As String = FindSafeFieldName(Shapefile, fieldName)
				If MsgBox("The field name '" & fieldName & "' already exits in the Attribute Table.  This field must be renamed before displaying the table.  Do you wish to rename this field to '" & newName & "'?", MsgBoxStyle.YesNo, "Name conflict detected") = MsgBoxResult.Yes Then
					Shapefile.StartEditingTable()
					Shapefile.Field(i).Name = newName
					Shapefile.StopEditingTable(True)
					fieldName = newName
				Else
					Return False
				End If
			End If
			FieldNames.Add(fieldName, fieldName)

			MoveProgressBar(ProgressBar1, i + 1, _currentKml.m_sf.Filename, True)

		Next i
		ProgressBar1.Visible = False
		ProgressBar1.Value = 0
		StatusBarPanel1.Text = ""
		' Allocate a table
		Table = New DataTable("DBF")

		With GridStyle
			.MappingName = "DBF"
			.AllowSorting = False
			' The grid becomes read-only when the .dbf beside the .shp carries the read-only file
			' attribute. Its path is built by replacing ".shp" with ".dbf".
			If (File.GetAttributes(Replace(_currentKml.m_sf.Filename, ".shp", ".dbf")) And FileAttributes.ReadOnly) = FileAttributes.ReadOnly Then
				.ReadOnly = True
			End If
		End With
		' Define the table columns
		ReDim ColumnStyle(Shapefile.NumFields)
		' Add FeatureID column and define as primary key. This allows fast
		' row based selection via .Find
		Dim pColumn As New System.Data.DataColumn("FeatureID", GetType(System.Int32))
		' Each row loaded below supplies its own FeatureID, the shape index i, so column 0 always
		' equals the shape index that the search and mouse handlers pass to AddByIndex. As the
		' primary key, it lets rows be found by key.
		pColumn.AutoIncrement = True
		pColumn.Unique = True
		ColumnStyle(0) = New DataGridTextBoxColumn
		ColumnStyle(0).MappingName = "FeatureID"
		ColumnStyle(0).HeaderText = "FeatureID"
		AddHandler ColumnStyle(0).TextBox.KeyDown, New System.Windows.Forms.KeyEventHandler(AddressOf DataGridCell_KeyDown)
		GridStyle.GridColumnStyles.Add(ColumnStyle(0))
		Table.Columns.Add(pColumn)
		' The primary key is set as a one-element array holding the FeatureID column.
		Dim pDataColumn(0) As DataColumn
		pDataColumn = Table.PrimaryKey
		ReDim pDataColumn(0)
		pDataColumn.SetValue(pColumn, 0)
		Table.PrimaryKey = pDataColumn

		Dim fldcount As Integer = Shapefile.NumFields

		' Add the table columns
		For i = 0 To fldcount - 1
			Dim ColumnType As System.Type = Nothing
			' Shapefile double, integer and string fields map to the matching .NET column types.
			' Grid and table columns are named after the field.
			Select Case Shapefile.Field(i).Type
				Case FieldType.DOUBLE_FIELD
					ColumnType = GetType(Double)
				Case FieldType.INTEGER_FIELD
					ColumnType = GetType(Integer)
				Case FieldType.STRING_FIELD
					ColumnType = GetType(String)
			End Select

			' Create a grid column style
			ColumnStyle(i + 1) = New DataGridTextBoxColumn
			ColumnStyle(i + 1).MappingName = Shapefile.Field(i).Name
			ColumnStyle(i + 1).HeaderText = Shapefile.Field(i).Name

			AddHandler ColumnStyle(i + 1).TextBox.KeyDown, New System.Windows.Forms.KeyEventHandler(AddressOf DataGridCell_KeyDown)

			GridStyle.GridColumnStyles.Add(ColumnStyle(i + 1))


			' Create a table column
			Table.Columns.Add(Shapefile.Field(i).Name, ColumnType)
		Next i

		Table.AcceptChanges()
		DataGrid1.TableStyles.Clear()
		DataGrid1.TableStyles.Add(GridStyle)

		' The copy is taken after AcceptChanges but before any rows load, so m_selected has the
		' same columns and no rows.
		_currentKml.m_selected = New DataTable("SELECTED_SHAPES")
		_currentKml.m_selected = Table.Copy

		' Populate the table

		Dim ShpRow(fldcount) As Object
		' BeginLoadData suspends notifications, index upkeep and constraints during the bulk load.
		' LoadDataRow with True accepts each row as unchanged.
		Table.BeginLoadData()
		For i = 0 To Shapefile.NumShapes - 1
			ShpRow(0) = i
			For j As Integer = 0 To fldcount - 1

				ShpRow(j + 1) = Shapefile.CellValue(j, i)

			Next j
			Table.LoadDataRow(ShpRow, True)
		Next
		Table.EndLoadData()


		Return True
	End Function

#Region "Datagrid Events"
	''' <summary>
	''' Acts only when the hit test reports column -1, the row-header area. The map selection is
	''' then rebuilt from every selected grid row while the map is locked, and Finally unlocks it
	''' even if a step fails. Any exception in the handler is silently ignored.
	''' </summary>
	Private Sub DataGrid1_MouseUp(ByVal sender As Object, _
		   ByVal e As System.Windows.Forms.MouseEventArgs) Handles DataGrid1.MouseUp

		Dim iSelectedRow As Integer
		Dim dt As DataTable

		Try

			Dim hti As System.Windows.Forms.DataGrid.HitTestInfo
			hti = Me.DataGrid1.HitTest(e.X, e.Y)
			Dim dtTempTable As DataTable = Nothing
			dtTempTable = DataGrid1.DataSource
			If hti.Column = -1 Then
				g_MW.View.LockMap()
				Try
					g_MW.View.ClearSelectedShapes()
					Dim l_handle As Integer = g_MW.Layers.CurrentLayer.GetHashCode

					Dim oColorScheme As ShapefileColorScheme = g_MW.Layers(l_handle).ColoringScheme

					g_MW.Layers(l_handle).ColoringScheme = oColorScheme
					For iSelectedRow = 0 To dtTempTable.Rows.Count - 1
						If Me.DataGrid1.IsSelected(iSelectedRow) Then

							g_MW.View.SelectedShapes.AddByIndex(DataGrid1.Item(iSelectedRow, 0), g_MW.View.SelectColor)

						End If
					Next
				Finally
					g_MW.View.UnlockMap()
				End Try
			End If
			dt = DataGrid1.DataSource

		Catch ex As Exception

		End Try

	End Sub

#End Region


End Class
