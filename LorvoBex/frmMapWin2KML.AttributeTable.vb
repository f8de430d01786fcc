' Loads a shapefile's attributes into a grid-bound DataTable keyed by an auto-incremented
' FeatureID column and lets the user sort, filter to the selected rows, blank cells and zoom to
' selected features. The shared state sits on _currentKml: m_table holds the full table,
' m_selected holds the filtered copy, m_sf is the shapefile, and gb_selected_column carries the
' header column picked by a right-click to the sort handlers. ShowSelected and RestoreMainView
' swap DataGrid1.DataSource between m_table and m_selected, matching rows by the FeatureID in grid
' column 0. ZoomToSelected builds one padded box around MapWindow's selected shapes, points Google
' Earth at its centre, then sets the MapWindow view to it. The rest wires menus, toolbar buttons
' and resize layout to these routines and to the export routines.
#Region "Imports"

Imports System.Drawing
Imports System.Windows.Forms
Imports System.IO
Imports System.IO.Directory
Imports System.IO.Path
Imports System.Drawing.Color
Imports System.ComponentModel
Imports MapWinGIS
Imports System.Web
Imports System.math
Imports System.Collections.Hashtable
Imports Shp2EIconManager
Imports EARTHLib


#End Region

Partial Public Class frmMapWin2KML
    Inherits System.Windows.Forms.Form


#Region "Private Functions"
#Region "Load the Attributes Table"


    ''' <summary>
    ''' Builds Table from the shapefile's field list and fills it from whatever DataTable DataGrid1
    ''' currently shows. Field names are checked for duplicates first, because Table.Columns.Add and
    ''' the grid's column mapping both need unique names. Returning False at that stage leaves the
    ''' caller's Table untouched. On success the grid gets a fresh style named "DBF", and m_selected
    ''' gets an empty copy of the new schema.
    ''' </summary>
    Private Function LoadTable_Columns(ByVal Shapefile As MapWinGIS.Shapefile, ByRef Table As DataTable, ByVal column_op As Integer, ByVal delcol As Integer) As Boolean
        ' The table is loaded by column
        ' Get rid of items that are missing in items.
        Dim i As Integer
        Dim numRows As Integer
        Dim numColumns As Integer
        Dim fieldNames As String
        Dim hsh As New HashTable
        Dim DTTableStyle As New System.Windows.Forms.DataGridTableStyle
        Dim fieldName() As DataColumn
        Dim cnt As Integer
        Dim MyColumnArray() As System.Windows.Forms.DataGridTextBoxColumn
        Dim DBL_Dgrid1 As New System.Windows.Forms.DataGrid
        DBL_Dgrid1 = Me.DataGrid1
        Dim datatable1 As New DataTable
        ' datatable1 is only used for its row and column counts; the cell values themselves are
        ' read through the grid indexer on DBL_Dgrid1, which refers to DataGrid1.
        datatable1 = DBL_Dgrid1.DataSource
        ' First check to see that the shapefile has unique field names
        Dim j As Integer
        For j = 0 To Shapefile.NumFields - 1
            fieldNames = Shapefile.Field(j).Name
            ' hsh holds every name accepted so far, so only the second and later occurrences of a
            ' name are offered for renaming.
            If hsh.ContainsKey(fieldNames) Then
                ' Example: with fields "AREA", "AREA" and "AREA_1", the second "AREA" is offered
                ' "AREA_2", since "AREA_1" is already taken.
                Dim newName As String = FindSafeFieldName(Shapefile, fieldNames)
                Dim dlgres As Microsoft.VisualBasic.MsgBoxResult = MsgBox( _
                     "The field name '" & fieldNames & _
                      "' already exits in the Attribute Table.  This field must be renamed before displaying the table.  Do you wish to rename this field to '" & newName & "'?", _
                      MsgBoxStyle.YesNo, "Name conflict detected")

                If dlgres = MsgBoxResult.Yes Then
                    ' Rename the field in the shapefile
                    Shapefile.StartEditingTable()
                    ' The rename is written to the shapefile inside an edit session, so later
                    ' FindSafeFieldName calls see the new name as taken.
                    Shapefile.Field(j).Name = newName
                    Shapefile.StopEditingTable()
                    fieldNames = newName
                Else
                    ' Return an error message 
                    Return False
                End If
            End If
            ' Hashtable.Add throws on a duplicate key, which is why a duplicate must be renamed or
            ' rejected before this line is reached.
            hsh.Add(fieldNames, fieldNames)

        Next j
        ' Column changes
        Table = New DataTable("DBF")


        With DTTableStyle
            ' The grid applies a table style only when its MappingName equals the bound
            ' DataTable's TableName, which is set to "DBF" just above.
            .MappingName = "DBF"
            .AllowSorting = False
        End With

        'define our Dgrid array
        ReDim MyColumnArray(Shapefile.NumFields)

        ' MyColumnArray has NumFields + 1 slots: slot 0 styles FeatureID and slot i + 1 styles
        ' shapefile field i, keeping grid column positions aligned with Table's columns.
        Dim FeatureIDColumn As DataColumn
        'Now add the FeatureID column
        FeatureIDColumn = New DataColumn("FeatureID", GetType(System.Int32))
        FeatureIDColumn.AutoIncrement = True
        ' AutoIncrement plus Unique makes FeatureID usable as the single primary key set below.
        ' LoadDataRow relies on that key to decide whether to add a row or update one.
        FeatureIDColumn.Unique = True

        MyColumnArray(0) = New System.Windows.Forms.DataGridTextBoxColumn
        MyColumnArray(0).MappingName = "FeatureID"
        MyColumnArray(0).HeaderText = "FeatureID"
        ' Each cell editor gets the Delete handler, so pressing Delete while editing clears the
        ' cell instead of only its text.
        AddHandler MyColumnArray(0).TextBox.KeyDown, AddressOf DataGridCell_KeyDown
        DTTableStyle.GridColumnStyles.Add(MyColumnArray(0))

        Table.Columns.Add(FeatureIDColumn)
        fieldName = Table.PrimaryKey
        ' PrimaryKey returns an array, so a new one-element array holding FeatureID is built and
        ' assigned back.
        ReDim fieldName(0)
        fieldName(0) = FeatureIDColumn
        Table.PrimaryKey = fieldName
        cnt = Shapefile.NumFields

        For i = 0 To Shapefile.NumFields - 1
            Dim colType As System.Type = Nothing
            ' Only double, integer and string fields are mapped; any other field type leaves
            ' colType as Nothing.
            Select Case Shapefile.Field(i).Type
                Case FieldType.DOUBLE_FIELD
                    colType = GetType(System.Double)
                Case FieldType.INTEGER_FIELD
                    colType = GetType(System.Int32)
                Case FieldType.STRING_FIELD
                    colType = GetType(System.String)
            End Select

            'Add the Column characteristics to the Array
            MyColumnArray(i + 1) = New System.Windows.Forms.DataGridTextBoxColumn
            ' MappingName must match the column name added to Table below, or this style column
            ' binds to nothing.
            MyColumnArray(i + 1).MappingName = Shapefile.Field(i).Name
            MyColumnArray(i + 1).HeaderText = Shapefile.Field(i).Name
            AddHandler MyColumnArray(i + 1).TextBox.KeyDown, AddressOf DataGridCell_KeyDown
            DTTableStyle.GridColumnStyles.Add(MyColumnArray(i + 1))

            'Add the Column
            Table.Columns.Add(Shapefile.Field(i).Name, colType)
        Next
        'Set the Table Style
        Table.AcceptChanges()
        ' Clearing the old styles first ensures the grid does not keep a style from an earlier
        ' load with the same mapping name.
        DataGrid1.TableStyles.Clear()
        DataGrid1.TableStyles.Add(DTTableStyle)

        _currentKml.m_selected = New DataTable("SELECTED_SHAPES")
        ' Table has columns but no rows at this point, so the copy gives m_selected the same
        ' schema and key with no data. ShowSelected later relies on that when it imports rows into
        ' it.
        _currentKml.m_selected = Table.Copy


        ' numRows is the last row index, so an empty source table gives -1 and the fill loop does
        ' not run.
        numRows = datatable1.Rows.Count - 1
        numColumns = Shapefile.NumFields
        Dim loadRow(numColumns) As Object
        Table.BeginLoadData()
        For i = 0 To numRows
            loadRow(0) = i
            ' Starting j at -1 writes grid column 0 into slot 0, replacing the i stored just
            ' above. Example: with 5 source columns and column_op 2, j runs -1 to 3 and copies
            ' grid columns 0 to 4 into slots 0 to 4.
            For j = -1 To datatable1.Columns.Count - column_op
                loadRow(j + 1) = DBL_Dgrid1(i, j + 1)
            Next
            ' With True the row is accepted immediately; if its FeatureID already exists, the
            ' existing row is updated rather than a second one added. BeginLoadData/EndLoadData
            ' suspend index maintenance and constraint checks around the batch.
            Table.LoadDataRow(loadRow, True)
        Next
        Table.EndLoadData()
        Return True
    End Function

    Private Sub DataGridCell_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        ' Only Delete is handled; other keys pass through to the editor unchanged.
        If e.KeyCode = System.Windows.Forms.Keys.Delete Then
            Dim cell As DataGridCell = Me.DataGrid1.CurrentCell
            ' Column 0 is FeatureID and stays protected. Cells outside the shapefile's field count
            ' and shape count are also ignored, so only real attribute cells become DBNull.
            If cell.ColumnNumber < 1 Then
                '' Do nothing
            ElseIf cell.RowNumber < 0 Then
                '' Do nothing
            ElseIf cell.ColumnNumber > _currentKml.m_sf.NumFields _
            Then
                '' Do nothing
            ElseIf cell.RowNumber >= _currentKml.m_sf.NumShapes _
            Then
                '' Do nothing
            Else
                DataGrid1.Item(cell.RowNumber, cell.ColumnNumber) = DBNull.Value
            End If
        End If
    End Sub
    ''' <summary>
    ''' Returns OldName with the smallest suffix "_1", "_2", … that does not collide with any field
    ''' currently in the shapefile. OldName itself does not need to be free.
    ''' </summary>
    Private Function FindSafeFieldName(ByVal sf As MapWinGIS.Shapefile, ByVal OldName As String) As String
        Dim FieldArray As New Hashtable
        Dim i As Integer
        Dim j As Integer = 1
        Dim fieldNames As String
        For i = 0 To sf.NumFields - 1
            fieldNames = sf.Field(i).Name
            ' The ContainsKey check is needed because the shapefile may still hold duplicate
            ' names, and Add would throw on the second one.
            If Not FieldArray.ContainsKey(fieldNames) Then
                FieldArray.Add(fieldNames, fieldNames)
            End If
        Next i

        Do While FieldArray.ContainsKey(OldName & "_" & CStr(j))
            j = j + 1
        Loop
        Return OldName & "_" & CStr(j)
    End Function
    ''' <summary>
    ''' Toggles the grid between all rows and only the highlighted rows. When m_selected is already
    ''' showing, it restores the full view. Otherwise it rebuilds m_selected from the highlighted
    ''' rows and binds it, and the button caption follows the current mode.
    ''' </summary>
    Private Sub ShowSelected()
        Dim Rowcount As Integer = 0
        Dim i As Integer
        Dim dgRow As Integer
        Dim Index As Integer
        If System.Object.ReferenceEquals(DataGrid1.DataSource, _currentKml.m_selected) Then
            RestoreMainView()
            Me.btnShowSelected.Text = "Show Selected"
        Else
            _currentKml.m_selected.BeginLoadData()
            ' Clear keeps m_selected's columns and key, so rows from m_table can be imported with
            ' matching structure.
            _currentKml.m_selected.Clear()
            For i = 0 To _currentKml.m_table.Rows.Count - 1 Step 1
                '' Loop through current rows in table and grab selected ones
                If DataGrid1.IsSelected(i) Then
                    ' The grid row index may differ from the m_table row index after sorting, so
                    ' the FeatureID in grid column 0 is looked up to find the source row.
                    Index = FindTableValue(DataGrid1.Item(i, 0))
                    _currentKml.m_selected.ImportRow(_currentKml.m_table.Rows(Index))
                    Rowcount += 1
                End If
            Next
            _currentKml.m_selected.EndLoadData()
            DataGrid1.DataSource = _currentKml.m_selected

            ' The imported rows are the only rows in m_selected, so highlighting rows 0 to
            ' Rowcount - 1 marks all of them as selected in the filtered view.
            For dgRow = 0 To Rowcount - 1
                DataGrid1.Select(dgRow)
            Next
            ' Resetting m_oldRow and m_oldCol to -1 marks that no previous cell position applies
            ' to the newly bound table.
            _currentKml.m_oldRow = -1
            _currentKml.m_oldCol = -1
            Me.btnShowSelected.Text = "Show All"
        End If
    End Sub
    ''' <summary>
    ''' Linear scan of m_table for the row whose first column equals Index. If no row matches, the
    ''' function ends without Return and yields Integer's default of 0.
    ''' </summary>
    Private Function FindTableValue(ByVal Index As Integer) As Integer
        Dim rw As Integer
        For rw = 0 To _currentKml.m_table.Rows.Count - 1
            If _currentKml.m_table.Rows(rw).Item(0) = Index Then
                Return rw
            End If
        Next
    End Function
    ''' <summary>
    ''' Rebinds m_table and re-highlights the rows whose FeatureID appears in m_selected. Nothing is
    ''' done when m_table is already bound, and any exception is swallowed.
    ''' </summary>
    Private Sub RestoreMainView()
        'used with show all function, MapWinGIS code also restores selected shapes on the main map, however
        'we do not change the selection status of any features when we change the table view.
        Try
            If Not System.Object.ReferenceEquals(DataGrid1.DataSource, _currentKml.m_table) Then

                Dim Index As Integer
                'first, set the dataset back to the main dataset (m_table)
                DataGrid1.DataSource = _currentKml.m_table
                Dim htbl As New Hashtable
                'second, add the features in the selected table to a hashtable
                Dim i As Integer
                ' No grid row keeps the highlight of the view before, so only the selected features are reselected.
                For i = 0 To _currentKml.m_table.Rows.Count - 1 Step 1
                    DataGrid1.UnSelect(i)
                Next
                For i = 0 To _currentKml.m_selected.Rows.Count - 1 Step 1
                    ' Keyed by FeatureID; the key is unique in m_table, so each row copied into
                    ' m_selected adds one entry.
                    htbl.Add(_currentKml.m_selected.Rows(i).Item(0), True)
                Next
                'now remove those features in the datagrid that are also in the hashtable and select the row
                For i = 0 To _currentKml.m_table.Rows.Count - 1 Step 1
                    ' Grid column 0 holds the FeatureID of the row at display position i, so the
                    ' match works even when the view is sorted.
                    Index = DataGrid1.Item(i, 0)
                    If htbl.ContainsKey(Index) Then
                        DataGrid1.Select(i)
                        ' Removing a matched ID means each ID selects at most one grid row.
                        htbl.Remove(Index)
                    End If
                Next

                _currentKml.m_oldRow = -1
                _currentKml.m_oldCol = -1
            End If
        Catch ex As Exception
        End Try

    End Sub
    ''' <summary>
    ''' Zooms both Google Earth and the MapWindow view to the union of the selected shapes' extents,
    ''' plus padding. A blank layer projection stops here and offers to set one; the zoom does not
    ''' continue in this call even if the user sets one.
    ''' </summary>
    Private Sub ZoomToSelected()

        If Trim(_currentKml.m_sfProjection) = "" Then
            RaiseAlert()
            Return
        End If
        Dim clsShpHndlr As New ShapeHandler2
        Dim ExtentTotal As Double
        Dim ExtentLayer As Double
        Dim ExtentVert As Double
        Dim ShapeRight As Double
        Dim ShapeTop As Double
        Dim ShapeLeft As Double
        Dim ShapeBottom As Double


        Dim EyeAltitude As Double
        Dim EyeLatitude As Double
        Dim EyeLongitude As Double
        Dim clsMapWinExt As MapWinGIS.Extents
        Dim earth As EARTHLib.KHInterface
        'If there is at least one layer then zoom to the extents of the layer if it is visible. If not visible, then make visible. 
        Dim Right As Double
        Dim Left As Double
        Dim Top As Double
        Dim Bottom As Double
        Dim pad As Double
        Dim padTB As Double
        Dim i As Integer
        ' With nothing selected, or no selection object at all, the routine does nothing.
        If Not g_MW.View.SelectedShapes Is Nothing Then
            If g_MW.View.SelectedShapes.NumSelected > 0 Then

                With g_MW.View
                    ' The box is seeded from the first selected shape, so the min/max comparisons
                    ' below start from real values rather than zero.
                    With .SelectedShapes.Item(0)
                        Right = .Extents.xMax
                        Left = .Extents.xMin
                        Top = .Extents.yMax
                        Bottom = .Extents.yMin
                    End With
                    If Trim(_currentKml.m_sfProjection) = _currentKml._targetProjection Then
                        'no reprojection needed
                    Else
                        ' Corners are reprojected as points, top-right and bottom-left, into the
                        ' target projection so the box is compared in the units Google Earth is
                        ' given.
                        clsShpHndlr.ReProjectPoint(Right, Top, _currentKml.m_sfProjection, _currentKml._targetProjection)
                        clsShpHndlr.ReProjectPoint(Left, Bottom, _currentKml.m_sfProjection, _currentKml._targetProjection)
                    End If

                    ' The loop starts again at item 0; comparing the first shape with itself
                    ' changes nothing, so it is harmless.
                    For i = 0 To .SelectedShapes.NumSelected - 1
                        ' The current layer is made visible on each pass, so the zoomed area shows
                        ' the features.
                        If Not g_MW.Layers(g_MW.Layers.CurrentLayer).Visible Then
                            g_MW.Layers(g_MW.Layers.CurrentLayer).Visible = True
                        End If
                        With .SelectedShapes.Item(i).Extents
                            ShapeRight = .xMax
                            ShapeTop = .yMax
                            ShapeLeft = .xMin
                            ShapeBottom = .yMin
                        End With

                        If Trim(_currentKml.m_sfProjection) = _currentKml._targetProjection Then
                            'no reprojection needed
                        Else
                            clsShpHndlr.ReProjectPoint(ShapeRight, ShapeTop, _currentKml.m_sfProjection, _currentKml._targetProjection)
                            clsShpHndlr.ReProjectPoint(ShapeLeft, ShapeBottom, _currentKml.m_sfProjection, _currentKml._targetProjection)
                        End If


                        If ShapeRight > Right Then
                            Right = ShapeRight
                        End If


                        If ShapeTop > Top Then
                            Top = ShapeTop
                        End If

                        If ShapeLeft < Left Then
                            Left = ShapeLeft
                        End If

                        If ShapeBottom < Bottom Then
                            Bottom = ShapeBottom
                        End If
                    Next

                    ' Padding scales with the box size through the view's ExtentPad. Example: Left
                    ' 10, Right 12 and ExtentPad 0.05 give pad 0.1 and a range of 9.9 to 12.1. A
                    ' single point has zero width and gets a fixed pad of 1 instead.
                    pad = Right - Left
                    pad = pad * .ExtentPad
                    If pad = 0.0# Then pad = 1.0#
                    Right = Right + pad
                    Left = Left - pad
                    padTB = Top - Bottom
                    padTB = padTB * .ExtentPad
                    If padTB = 0.0# Then padTB = 1.0#
                    Top = Top + padTB
                    Bottom = Bottom - padTB
                    clsMapWinExt = New MapWinGIS.ExtentsClass
                    clsMapWinExt.SetBounds(Left, Bottom, 0.0#, Right, Top, 0.0#)

                    'Hand off to Google Earth for the big jump
                    earth = New EARTHLib.KHInterface
                    ' Both branches take the midpoint and the absolute width, whichever corner is
                    ' larger. After the min/max pass and padding, Right is normally the larger
                    ' one.
                    If Right > Left Then
                        EyeLongitude = Left + ((Right - Left) / 2.0#)
                        ExtentTotal = Right - Left
                    Else
                        EyeLongitude = Right + ((Left - Right) / 2.0#)
                        ExtentTotal = Left - Right
                    End If

                    If Top > Bottom Then
                        EyeLatitude = Bottom + ((Top - Bottom) / 2.0#)
                        ExtentLayer = Top - Bottom
                    Else
                        EyeLatitude = Top + ((Bottom - Top) / 2.0#)
                        ExtentLayer = Bottom - Top
                    End If
                    If _currentKml.m_bIsPoint Then
                        EyeAltitude = 500
                    Else
                        ' Camera height is the larger of width and height multiplied by 85500.
                        ' Example: width 0.2 and height 0.1 give an altitude of 17100. Point
                        ' layers use a fixed 500 instead.
                        ExtentVert = 85500.0R
                        If ExtentLayer < ExtentTotal Then
                            EyeAltitude = ExtentTotal * ExtentVert
                        Else
                            EyeAltitude = ExtentLayer * ExtentVert
                        End If
                    End If
                    ' A Google Earth failure is ignored, so the MapWindow view below is still set
                    ' to the padded box, its corners reprojected back to the layer's own units.
                    Try
                        earth.setViewParams(CType(EyeLatitude, Double), CType(EyeLongitude, Double), CType(EyeAltitude, Double), 0, 0, 1, 0.2)
                    Catch
                    End Try
                    ' The box was built in target units, so its corners are converted back before
                    ' being given to MapWindow.
                    If Trim(_currentKml.m_sfProjection) <> _currentKml._targetProjection Then
                        clsShpHndlr.ReProjectPoint(Right, Top, _currentKml._targetProjection, _currentKml.m_sfProjection)
                        clsShpHndlr.ReProjectPoint(Left, Bottom, _currentKml._targetProjection, _currentKml.m_sfProjection)
                        clsMapWinExt.SetBounds(Left, Bottom, 0.0#, Right, Top, 0.0#)
                    End If
                    ' Assigning Extents makes the MapWindow view zoom to the padded box.
                    .Extents = clsMapWinExt
                    ' Clean up
                    clsMapWinExt = Nothing
                End With
            End If
        End If
    End Sub
    ''' <summary>
    ''' A right-click on a column header stores that column for the sort handlers and opens the sort
    ''' menu. Every mouse-down also sets whether the grid can be edited, depending on which cell was
    ''' hit.
    ''' </summary>
    Private Sub DataGrid1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles DataGrid1.MouseDown

        Dim myHitTest As DataGrid.HitTestInfo = DataGrid1.HitTest(e.X, e.Y)
        Dim rowcount As Integer
        Dim myPoint As New System.Drawing.Point
        myPoint.X = e.X
        myPoint.Y = e.Y
        Try
            ' Row -1 with a column of 0 or more means the click landed on a column header.
            If myHitTest.Row = -1 _
            And myHitTest.Column >= 0 Then

                If e.Button = Windows.Forms.MouseButtons.Right Then
                    _currentKml.gb_selected_column = myHitTest.Column
                    Me.ColumnContextMenu.Show(Me.DataGrid1, myPoint)
                End If
            End If
            'Set Read Only Status
            If System.Object.ReferenceEquals(DataGrid1.DataSource, _currentKml.m_table) Then
                rowcount = _currentKml.m_table.Rows.Count
            Else
                rowcount = _currentKml.m_selected.Rows.Count
            End If
            ' Headers, the FeatureID column and clicks below the last row make the grid read-only.
            ' Only attribute cells of existing rows stay editable.
            If myHitTest.Row = -1 _
            OrElse myHitTest.Column < 1 _
            OrElse myHitTest.Row > rowcount - 1 Then
                DataGrid1.ReadOnly = True
            Else
                DataGrid1.ReadOnly = False
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Sorts the bound table's default view on one column and keeps the same records highlighted.
    ''' The map is locked from the start to the refresh so it does not redraw while rows move.
    ''' </summary>
    Private Sub Sort_Ascending(ByVal sort_column As Integer)
        Dim oTable As DataTable = CType(DataGrid1.DataSource, DataTable)
        Dim oView As DataView = oTable.DefaultView
        Dim drv As DataRowView
        Dim i As Integer
        Dim j As Integer
        Dim selRows As Integer
        Dim sc As New Collection()
        g_MW.View.LockMap()
        'Make a collection of selected items
        For i = 0 To oTable.Rows.Count - 1 Step 1
            If DataGrid1.IsSelected(i) Then
                sc.Add(DataGrid1.Item(i, 0), , , )
            End If
        Next
        'Sort the datatable
        oView.Sort = oTable.Columns(sort_column).ColumnName & " ASC"
        'Now order the collection
        '' Reselect rows after sort
        selRows = 0
        ' m_cSortedCollection stores FeatureIDs in the new display order, for use elsewhere after
        ' the sort.
        _currentKml.m_cSortedCollection = New Collection()
        For i = 0 To oView.Count - 1 Step 1
            drv = oView(i)
            _currentKml.m_cSortedCollection.Add(drv.Row(0), , , )

        Next
        For Each ndx As Integer In sc
            For j = 0 To oTable.Rows.Count - 1 Step 1
                ' Each saved FeatureID is compared, as text, with grid column 0 until its new row
                ' is found; only the first match is selected.
                If DataGrid1.Item(j, 0) = ndx.ToString Then
                    DataGrid1.Select(j)
                    Exit For
                End If
            Next j
            selRows += 1

        Next

        DataGrid1.Refresh()
        g_MW.View.UnlockMap()
    End Sub
    ''' <summary>
    ''' Same as Sort_Ascending except for the "desc" direction: selected FeatureIDs are kept, the
    ''' view is sorted, the display order is stored in m_cSortedCollection and the same records are
    ''' re-highlighted.
    ''' </summary>
    Private Sub Sort_Descending(ByVal sort_column As Integer)
        Dim oTable As DataTable = CType(DataGrid1.DataSource, DataTable)
        Dim oView As DataView = oTable.DefaultView
        Dim drv As DataRowView
        Dim i As Integer
        Dim j As Integer
        Dim selRows As Integer
        Dim sc As New Collection()
        g_MW.View.LockMap()
        'Make a collection of selected items
        For i = 0 To oTable.Rows.Count - 1 Step 1
            If DataGrid1.IsSelected(i) Then
                sc.Add(DataGrid1.Item(i, 0), , , )
            End If
        Next
        'Sort the datatable
        oView.Sort = oTable.Columns(sort_column).ColumnName & " desc"
        'Now order the collection
        '' Reselect rows after sort
        selRows = 0
        _currentKml.m_cSortedCollection = New Collection()
        For i = 0 To oView.Count - 1 Step 1
            drv = oView(i)
            _currentKml.m_cSortedCollection.Add(drv.Row(0), , , )

        Next
        For Each ndx As Integer In sc
            For j = 0 To oTable.Rows.Count - 1 Step 1
                If DataGrid1.Item(j, 0) = ndx.ToString Then
                    DataGrid1.Select(j)
                    Exit For
                End If
            Next j
            selRows += 1

        Next

        DataGrid1.Refresh()
        g_MW.View.UnlockMap()
    End Sub
    ''' <summary>
    ''' Fills m_table through the two-argument LoadTable overload and, on success, binds it. The
    ''' load button is then replaced by the search, sort, show-selected and zoom controls; on
    ''' failure only the button caption changes.
    ''' </summary>
    Private Sub LoadTable()

        ' show message that table loading
        btnLoadTable.Text = "Loading Table...."

        If LoadTable(_currentKml.m_sf, _currentKml.m_table) = True Then

            DataGrid1.DataSource = _currentKml.m_table
            ' The grid caption shows the shapefile's name without folder or extension.
            DataGrid1.CaptionText = Path.GetFileNameWithoutExtension(_currentKml.m_sf.Filename)
            btnLoadTable.Visible = False
            lblSearchFor.Visible = True
            txtQueryString.Visible = True
            mnuSort.Enabled = True
            btnSearch.Enabled = True
            btnShowSelected.Enabled = True
            btnZoomToSelected.Enabled = True
        Else
            btnLoadTable.Text = "Error Loading Table"
        End If

    End Sub
#End Region

#End Region

#Region "Menus and Tool bar"

    ''' <summary>
    ''' Opens the help page in the default browser through the shell.
    ''' </summary>
    Private Sub MenuItem2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem2.Click
        System.Diagnostics.Process.Start("http://help.example/getting_to_know#gis_tab")
    End Sub

    'btnSaveShapesAs
    Private Sub mnuSaveAs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSaveAs.Click
        ' LicenseAlert is shown when m_bValidLicense is False, and SaveAs runs after it in both
        ' cases.
        If m_bValidLicense = False Then
            LicenseAlert()
        End If
        SaveAs()

    End Sub
    'btnSaveAndLoad
    Private Sub mnuSaveAndLoad_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSaveAndLoad.Click
        If m_bValidLicense = False Then
            LicenseAlert()
        End If
        SaveLoad()

    End Sub
    Private Sub mnuSaveAsNetworkLink_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSaveAsNetworkLink.Click
        If m_bValidLicense = False Then
            LicenseAlert()
        End If
        LoadNetworkLink()

    End Sub

    ''' <summary>
    ''' The toolbar version of Save As releases m_KML after saving, so the next export builds a new
    ''' one.
    ''' </summary>
    Private Sub ToolStripButton1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton1.Click
        If m_bValidLicense = False Then
            LicenseAlert()
        End If
        SaveAs()
        m_KML = Nothing
    End Sub

    ''' <summary>
    ''' After saving and loading, the style array shrinks to one slot, its count goes to zero and
    ''' m_KML is released, so styles from this export are not carried into the next.
    ''' </summary>
    Private Sub ToolStripButton2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton2.Click
        If m_bValidLicense = False Then
            LicenseAlert()
        End If
        SaveLoad()
        ReDim _currentKml.m_Styles(0)
        _currentKml.m_iArrayCount = 0
        m_KML = Nothing
    End Sub

    ''' <summary>
    ''' Same reset as the Save-and-Load button, applied after the network link is created.
    ''' </summary>
    Private Sub ToolStripButton4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton4.Click
        If m_bValidLicense = False Then
            LicenseAlert()
        End If
        LoadNetworkLink()
        ReDim _currentKml.m_Styles(0)
        _currentKml.m_iArrayCount = 0
        m_KML = Nothing
    End Sub

#End Region

    Private Sub cboAltitudeMode_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboAltitudeMode.SelectedValueChanged
        ' Changing the altitude mode refreshes which 3D options are shown or enabled.
        Toggle3DOptions()
    End Sub
    Private Sub btnPointGraphic_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPointGraphic.Click
        ' m_bNamedImage is set before the viewer opens, and the viewer starts with the current
        ' named image.
        m_bNamedImage = True
        ChangeIcon = New BitmapViewerHost
        ChangeIcon.setBitmap(m_oNamedImage)
        ChangeIcon.Show()

    End Sub

    ''' <summary>
    ''' Advances the bar by one step and shows a status line such as "Writing roads to KML: 3 of
    ''' 10", or the sorting text when isTable is True. The status text is set in Finally, so it
    ''' updates even if Increment throws.
    ''' </summary>
    Private Sub MoveProgressBar(ByRef pProgress As Windows.Forms.ProgressBar, ByVal iCount As Long, ByVal sName As String, ByVal isTable As Boolean)
        Dim sMessage As String = ""
        If isTable Then
            sMessage = "Sorting table records " & iCount & " of " & pProgress.Maximum
        Else
            sMessage = "Writing " & Path.GetFileNameWithoutExtension(sName) & " to KML: " & iCount & " of " & pProgress.Maximum
        End If
        Try
            pProgress.Increment(1)
        Catch
            'Do nothing
        Finally
            StatusBarPanel1.Text = sMessage
        End Try
        ' DoEvents lets the bar and status panel repaint while the caller's loop keeps the UI
        ' thread busy.
        Application.DoEvents()
    End Sub

    Private Sub frmMapWin2KML_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Fixed starting size: 475 high and 368 wide.
        Me.Height = 475
        Me.Width = 368
    End Sub
    Private Sub frmMapWin2KML_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' The progress bar is placed just above the status bar first, because the tab control
        ' height below is derived from its position.
        Me.ProgressBar1.Location = New System.Drawing.Point(5, Me.StatusBar1.Location.Y - 10)

        'Change the height of the tab control
        Me.StatusBarPanel1.Width = Me.Width - 5

        Me.TabControl1.Width = Me.Width - 20
        ' The expression simplifies to the bar's Y minus its height minus 25. Example: bar at Y
        ' 400 with height 20 gives a tab height of 355.
        Me.TabControl1.Height = Me.Height - (Me.Height - (Me.ProgressBar1.Location.Y - Me.ProgressBar1.Height - 25))

        ' Change the position and width of the progress bar
        ProgressBar1.Location = New System.Drawing.Point(5, Me.TabControl1.Location.Y + Me.TabControl1.Height + 5)
        ' Once the tab is sized, the bar is moved to 5 pixels below it and given the width of the
        ' first tab page.
        ProgressBar1.Width = Me.TabPage1.Width
        'Adjust controls in groups

        'grpKmlOptions
        Me.grpKmlOptions.Width = Me.TabControl1.Width - 25
        Me.txtKmlLayerName.Width = Me.grpKmlOptions.Width - Me.txtKmlLayerName.Location.X - 5
        ' Room is kept on the right for the percent label, which is then placed 5 pixels after the
        ' text box.
        Me.txtOpacity.Width = Me.grpKmlOptions.Width - Me.txtOpacity.Location.X - (Me.lblPercentSymbol.Width + 40)
        Me.lblPercentSymbol.Location = New System.Drawing.Point(Me.txtOpacity.Location.X + Me.txtOpacity.Width + 5, Me.lblPercentSymbol.Location.Y)

        'grp3dOptions

        Me.grp3dOptions.Width = Me.TabControl1.Width - 25
        Me.cboAltitudeMode.Width = Me.grp3dOptions.Width - Me.cboAltitudeMode.Location.X - 5
        Me.GroupBox3.Width = Me.grp3dOptions.Width - 15
        Me.cboAltitudeAttributeField.Width = Me.grp3dOptions.Width - Me.cboAltitudeAttributeField.Location.X - 25
        Me.cboUnits.Width = Me.grp3dOptions.Width - Me.cboUnits.Location.X - 25

        'GroupBox1 Error generating kml file
        Me.GroupBox1.Width = Me.TabControl1.Width - 25

        'grpPtSymbol
        Me.grpPointOptions.Width = Me.TabControl1.Width - 25
        ' The height box is sized from the 3D options group's width, not the point options group
        ' it sits beside.
        Me.txtHeight.Width = Me.grp3dOptions.Width - Me.txtHeight.Location.X - 100
        Me.cboFeatureName.Width = Me.TabControl1.Width - Me.cboFeatureName.Location.X - 25
        Me.cboSnippet.Width = Me.cboFeatureName.Width
        Me.cboFolderField.Width = cboFeatureName.Width
        'End of grpPtSymbol

        grpSelectAttributes.Width = Me.TabControl1.Width - 25
        ' The attribute list group fills the tab height minus 155. The tree view inside it leaves
        ' room for the select/unselect buttons placed on the row below it.
        grpSelectAttributes.Height = Me.TabControl1.Height - 155

        Me.tvAttributes.Width = Me.grpSelectAttributes.Width - Me.tvAttributes.Location.X - 5
        Me.tvAttributes.Height = Me.grpSelectAttributes.Height - 20 - Me.btnSelectAll2.Height
        Dim bY As Integer = Me.tvAttributes.Location.Y + Me.tvAttributes.Height + 5
        Me.btnSelectAll2.Location = New System.Drawing.Point(Me.tvAttributes.Location.X, bY)
        ' The Unselect All button is right-aligned with the tree view, on the same row as Select
        ' All.
        Me.btnUnselectAll2.Location = New System.Drawing.Point(Me.tvAttributes.Location.X + Me.tvAttributes.Width - Me.btnUnselectAll2.Width, bY)
        Me.btnSearch.Location = New System.Drawing.Point(Me.TabControl1.Width - Me.btnSearch.Width - 10, Me.btnSearch.Location.Y)
        Me.txtQueryString.Width = Me.TabControl1.Width - Me.txtQueryString.Location.X - Me.btnSearch.Width - 15
        Me.DataGrid1.Width = Me.TabControl1.Width - 25
        ' The grid fills the tab's width and height, minus room for the buttons placed directly
        ' under it below.
        Me.DataGrid1.Height = Me.TabControl1.Height - Me.btnShowSelected.Height - 80
        Me.btnZoomToSelected.Location = New System.Drawing.Point(Me.TabControl1.Width - Me.btnZoomToSelected.Width - 10, Me.DataGrid1.Location.Y + Me.DataGrid1.Height + 5)
        Me.btnShowSelected.Location = New System.Drawing.Point(10, Me.DataGrid1.Location.Y + Me.DataGrid1.Height + 5)
    End Sub
#Region "Sort The Attributes Table"
    ''' <summary>
    ''' Uses the column stored by the last right-click on a header and records that the table has
    ''' been sorted.
    ''' </summary>
    Private Sub SortDescending_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SortDescending.Click
        Sort_Descending(_currentKml.gb_selected_column)
        _currentKml.m_bWasSorted = True
    End Sub

    Private Sub SortAscending_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SortAscending.Click
        Sort_Ascending(_currentKml.gb_selected_column)
        _currentKml.m_bWasSorted = True
    End Sub
#End Region
#Region "Form Menu Actions"
    Private Sub mnuFormOnTop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuFormOnTop.Click
        ' TopMost and the menu check mark are flipped together, so the check always shows the
        ' current state.
        If Me.mnuFormOnTop.Checked = False Then
            Me.TopMost = True
            Me.mnuFormOnTop.Checked = True
        Else
            Me.TopMost = False
            Me.mnuFormOnTop.Checked = False
        End If
    End Sub
#End Region
#Region " Actions for the Attribute Table Form"
    Private Sub btnLoadTable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLoadTable.Click
        LoadTable()
    End Sub

    Private Sub btnZoomToSelected_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnZoomToSelected.Click
        ZoomToSelected()
    End Sub

    Private Sub btnShowSelected_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnShowSelected.Click
        ShowSelected()
    End Sub

#End Region

    ''' <summary>
    ''' Asks for a projection when none is set. A non-blank answer is applied to the shapefile, with
    ''' failures ignored, and then always stored in m_sfProjection and the text box, so the next
    ''' zoom passes its projection check.
    ''' </summary>
    Private Sub RaiseAlert()
        Dim Result As Integer
        Result = MessageBox.Show("There is no projection associated with this data." + Chr(13) + "Would you like to set the projection?", "Projection Missing", MessageBoxButtons.YesNo, MessageBoxIcon.Warning)
        If Result = DialogResult.Yes Then
            Dim projString As String
            projString = GetProjectionFromUser("Shapefile Projection", "")
            ' A blank or whitespace-only entry counts as cancelled and changes nothing.
            If Trim(projString).Length > 0 Then
                Try

                    Dim sfTemp As New MapWinGIS.Shapefile
                    _currentKml.m_sf.Projection = projString

                Catch ex As Exception

                End Try
                _currentKml.m_sfProjection = projString
                txtProjection.Text = projString
            End If

        End If
    End Sub
End Class
