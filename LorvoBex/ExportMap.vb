' Exports the current map view as a georeferenced image, a world file and a KML ground overlay,
' then opens the overlay through an EARTHLib application object. ExportMapToKml runs
' doSaveGeoreferenced, which asks for a path, saves a snapshot of the map control's extents, and
' writes the world file beside it. For GIF output it rewrites the image with white made
' transparent. LoadInGE then writes the KML from the view extents, reprojected to WGS84 longitude
' and latitude, and opens it. The shared g_MW supplies the map control, the view extents and the
' project projection.
Option Strict Off
Option Explicit On
Imports System.IO
Imports EARTHLib

Module ExportMap
    Friend Sub ExportMapToKml()
        Call doSaveGeoreferenced()
    End Sub
    Private Sub doSaveGeoreferenced()
        ' p first holds the snapshot's dY, q the X of the lower-left pixel centre, and r the Y of
        ' the upper-left pixel centre.
        Dim p, q As Double
        Dim imgMapSnapshot As MapWinGIS.Image
        Dim Forms_Kml As String

        Dim SaveDialog As New System.Windows.Forms.SaveFileDialog
        Dim sFullPathName As String
        Dim sFullPathNameX As String
        Dim sThisMap As AxMapWinGIS.AxMap
        Dim sFullPathNameZ As String
        sFullPathNameZ = ""
        Forms_Kml = ""
        sFullPathNameX = ""
        Dim sName As String = ""
        ' The extension of the chosen name decides the save format, through USE_FILE_EXTENSION,
        ' and the world-file extension chosen below.
        SaveDialog.Filter = "All Image Types (*.bmp; *.gif; *.jpg)|*.bmp;*.gif;*.jpg|" & _
        "JPEG Image (*.jpg)|*.jpg|" & _
        "Bitmap Image (*.bmp)|*.bmp|" & _
        "GIF Image (*.gif)|*.gif"
        SaveDialog.FilterIndex = 1
        SaveDialog.RestoreDirectory = True
        If SaveDialog.ShowDialog() = Windows.Forms.DialogResult.OK Then
            sFullPathName = SaveDialog.FileName
            ' This is the path without its extension, and the world file and KML share it as their
            ' base.
            sFullPathNameZ = Path.GetDirectoryName(sFullPathName) & "\" & Path.GetFileNameWithoutExtension(sFullPathName)
            sName = Path.GetFileNameWithoutExtension(sFullPathName)
            sThisMap = g_MW.GetOCX
            imgMapSnapshot = New MapWinGIS.Image
            ' The snapshot covers the map's current extents, and it replaces the empty Image
            ' created on the line before.
            imgMapSnapshot = sThisMap.SnapShot(sThisMap.Extents)
            Dim SaveOK As Boolean
            Dim dX As Double
            If sFullPathName <> "" Then
                ' When the save fails the method returns before writing any world file or KML.
                SaveOK = imgMapSnapshot.Save(sFullPathName, False, MapWinGIS.ImageType.USE_FILE_EXTENSION)
                If SaveOK = False Then
                    Exit Sub
                End If
                ' The transparency colour is set after the file has been written, so it changes
                ' only the in-memory image.
                Call SetTransparencyColor(imgMapSnapshot)
                dX = imgMapSnapshot.dX
                dX = Math.Round(dX, 10)
                p = imgMapSnapshot.dY
                q = Math.Round(imgMapSnapshot.XllCenter, 6)
                Dim r As Double
                ' Y of the top pixel row centre, built up from the lower-left centre. For example,
                ' YllCenter 1000, Height 501 and dY 2 give 1000 + 500*2 = 2000. Abs keeps the
                ' offset upward whatever the sign of dY.
                r = Math.Round(imgMapSnapshot.YllCenter + Math.Abs((imgMapSnapshot.Height - 1) * p), 6)
                ' p is rounded only after r is computed, so r uses the unrounded dY.
                p = Math.Round(p, 10)
                sFullPathNameZ = Path.GetDirectoryName(sFullPathName) & "\" & Path.GetFileNameWithoutExtension(sFullPathName)
                Dim toff As String
                ' Any extension other than bmp, gif, jpg or jpeg keeps the generic .wld sidecar.
                toff = ".wld"
                Dim sExtension As String = Path.GetExtension(sFullPathName).ToLower
                Select Case sExtension
                    Case ".bmp"
                        toff = ".bpw"
                    Case ".gif"
                        toff = ".gfw"
                        ' The GIF on disk is rewritten at once, with white pixels made
                        ' transparent.
                        Call MakeTransparent(sFullPathName)
                    Case ".jpg", ".jpeg"
                        toff = ".jgw"
                End Select
                ' Forms_Kml holds the world-file path. For example, C:\out\map.gif gives
                ' C:\out\map.gfw and C:\out\map.kml.
                Forms_Kml = sFullPathNameZ & toff
                sFullPathNameX = sFullPathNameZ & ".kml"
                ' A six-line world file holds pixel width, two zero rotation terms, pixel height,
                ' then X and Y of the upper-left pixel centre. With no rotation, the lower-left X
                ' equals the upper-left X.
                ' The numbers are written with a "." separator whatever the locale.
                FileOpen(100, Forms_Kml, OpenMode.Output)
                PrintLine(100, dX.ToString(System.Globalization.CultureInfo.InvariantCulture))
                PrintLine(100, "0")
                PrintLine(100, "0")
                ' The "-" prefix makes the Y step negative, because image rows run downward from
                ' the upper-left pixel.
                PrintLine(100, "-" & p.ToString(System.Globalization.CultureInfo.InvariantCulture))
                PrintLine(100, q.ToString(System.Globalization.CultureInfo.InvariantCulture))
                PrintLine(100, r.ToString(System.Globalization.CultureInfo.InvariantCulture))
                FileClose(100)
            End If
            ' Any exception from closing the image, writing the KML or starting the EARTHLib
            ' application is swallowed, so the user sees no error.
            Try
                imgMapSnapshot.Close()
                imgMapSnapshot = Nothing
                LoadInGE(sFullPathName, sFullPathNameX, sName, sThisMap)
            Catch ex As Exception

            End Try
        End If
    End Sub
    Private Sub SetTransparencyColor(ByVal image As MapWinGIS.Image)
        Dim tColor As UInt32
        ' RGB packs red into the low byte, so white becomes 16777215 before the conversion to
        ' UInt32.
        tColor = Convert.ToUInt32(RGB(255, 255, 255))
        image.TransparencyColor = tColor
        tColor = image.TransparencyColor
    End Sub
    Private Sub LoadInGE(ByVal sPath As String, ByVal sKmlPath As String, ByVal sName As String, ByRef map As AxMapWinGIS.AxMap)
        ' The KML must exist before OpenKmlFile is called, so it is written first.
        WriteKmlOverlay(sPath, sKmlPath, sName, map)
        Dim earth As New EARTHLib.ApplicationGE

        earth.OpenKmlFile(sKmlPath, 1)

    End Sub
    Private Sub WriteKmlOverlay(ByVal sPath As String, ByVal sKmlPath As String, ByVal sName As String, ByRef map As AxMapWinGIS.AxMap)
        Dim top As Double = map.Bounds.X
        Dim left As Double = map.Bounds.Y

        Dim ext As MapWinGIS.Extents
        ext = New MapWinGIS.Extents
        ' The overlay box comes from the view's extents, not from the snapshot's pixel grid.
        ext = g_MW.View.Extents

        Dim xmin As Double
        Dim xmax As Double
        Dim ymin As Double
        Dim ymax As Double
        Dim zmin As Double
        Dim zmax As Double

        ' GetBounds fills its arguments in the order xmin, ymin, zmin, xmax, ymax, zmax.
        ext.GetBounds(xmin, ymin, zmin, xmax, ymax, zmax)

        Dim fs As FileStream

        Dim target_proj4 As String = "+proj=longlat +ellps=WGS84 +datum=WGS84 +no_defs"
        Dim source_proj4 As String = g_MW.Project.ProjectProjection

        ' The projection strings are compared exactly, so the same projection written differently
        ' still goes through reprojection.
        If target_proj4 = source_proj4 Then
            ' Must be already in WGS84 lat/lon coordinates, do nothing
        Else

            Dim r As New MapWinShapeHandler.ShapeHandler()

            ' Only the two corners are handed to ReProjectPoint, and they are later written as the
            ' LatLonBox.
            r.SetProjectionInfo(source_proj4, target_proj4)

            'get Re-Projected
            r.ReProjectPoint(xmin, ymin)
            r.ReProjectPoint(xmax, ymax)
        End If


        ' Any earlier KML at this path is replaced.
        If File.Exists(sKmlPath) Then
            File.Delete(sKmlPath)
        End If
        ' Create the file.
        fs = File.Create(sKmlPath)

        ' Each piece of the KML text is handed to AddGeImage.AddText together with the open
        ' stream.
        AddGeImage.AddText(fs, "<?xml version=""1.0"" encoding=""UTF-8""?>" & Environment.NewLine)
        AddGeImage.AddText(fs, "<kml xmlns=""http://earth.google.com/kml/2.1"">" & Environment.NewLine)

        AddGeImage.AddText(fs, "  <GroundOverlay>" & Environment.NewLine)
        ' Escape stops characters such as & or < in the name or path from breaking the XML.
        AddGeImage.AddText(fs, "    <name>" & System.Security.SecurityElement.Escape(sName) & "</name>" & Environment.NewLine)
        ' KML colours are aabbggrr, so alpha ab (171 of 255) draws the image at about 67% opacity
        ' with no tint.
        AddGeImage.AddText(fs, "    <color>abffffff</color>" & Environment.NewLine)
        AddGeImage.AddText(fs, "    <Icon>" & Environment.NewLine)
        ' The href is the full local path of the saved image.
        AddGeImage.AddText(fs, "       <href>" & System.Security.SecurityElement.Escape(sPath) & "</href>" & Environment.NewLine)
        AddGeImage.AddText(fs, "       <viewBoundScale>0.75</viewBoundScale>" & Environment.NewLine)
        AddGeImage.AddText(fs, "    </Icon>" & Environment.NewLine)
        AddGeImage.AddText(fs, "    <LatLonBox>" & Environment.NewLine)
        ' Writes up to 13 decimals with a "." separator whatever the locale, and never uses
        ' exponent notation.
        AddGeImage.AddText(fs, "       <north>" & ymax.ToString("0.#############", System.Globalization.CultureInfo.InvariantCulture) & "</north>" & Environment.NewLine)
        AddGeImage.AddText(fs, "       <south>" & ymin.ToString("0.#############", System.Globalization.CultureInfo.InvariantCulture) & "</south>" & Environment.NewLine)
        AddGeImage.AddText(fs, "       <east>" & xmax.ToString("0.#############", System.Globalization.CultureInfo.InvariantCulture) & "</east>" & Environment.NewLine)
        AddGeImage.AddText(fs, "       <west>" & xmin.ToString("0.#############", System.Globalization.CultureInfo.InvariantCulture) & "</west>" & Environment.NewLine)
        AddGeImage.AddText(fs, "    </LatLonBox>" & Environment.NewLine)
        AddGeImage.AddText(fs, "  </GroundOverlay>" & Environment.NewLine)
        AddGeImage.AddText(fs, "</kml>" & Environment.NewLine)

        fs.Close()
    End Sub
    Private Sub MakeTransparent(ByVal sPath As String)
        ' Reading the bytes into a MemoryStream leaves the file unlocked, so the bitmap can be
        ' saved back over the same path.
        Dim img As Image = Image.FromStream(New MemoryStream(File.ReadAllBytes(sPath)))

        Dim bmp As Bitmap
        bmp = CType(img, Bitmap)
        bmp.MakeTransparent(Color.White)
        bmp.Save(sPath, Imaging.ImageFormat.Gif)
        bmp.Dispose()

    End Sub
    Private Sub MakeTransparentGIF(ByVal sPath As String)
        ' Opens a 24 or 32 bit color GIF file and makes a pallette entry transparent
        ' Sets the transparent to the nearest-color to Color.White

        Dim img As Image = Image.FromFile(sPath)
        Dim pal As Drawing.Imaging.ColorPalette = img.Palette
        Dim bmp As New Bitmap(img.Width, img.Height, Imaging.PixelFormat.Format8bppIndexed)
        Dim bmData As Imaging.BitmapData
        Dim transparentIndex As Int32
        Dim i As Int32
        Dim bpal As Drawing.Imaging.ColorPalette = bmp.Palette
        Dim entryColor As Color
        Dim SPath2 As String
        Dim bmOrigData As Imaging.BitmapData
        Dim str As String = ""
        i = 0

        ' Each palette entry is copied with full alpha, and transparentIndex keeps the last entry
        ' that passes the white test, or 0 if none does.
        For Each entryColor In pal.Entries
            bpal.Entries(i) = Color.FromArgb(255, entryColor)
            str = bpal.Entries(i).R & ", " & bpal.Entries(i).B & ", " & bpal.Entries(i).G & ":   "
            If bpal.Entries(i) = Color.White Then
                transparentIndex = i
            End If
            i += 1
        Next
        MessageBox.Show(str)
        ' Only the chosen palette entry gets alpha 0.
        bpal.Entries(transparentIndex) = Color.FromArgb(0, pal.Entries(transparentIndex))

        bmp.Palette = bpal

        'copy the image to the bitmap object 
        bmOrigData = DirectCast(img, Bitmap).LockBits(New Rectangle(0, 0, img.Width, img.Height), Imaging.ImageLockMode.ReadOnly, img.PixelFormat)
        bmData = bmp.LockBits(New Rectangle(0, 0, bmp.Width, bmp.Height), Imaging.ImageLockMode.WriteOnly, bmp.PixelFormat)
        ' One byte is copied per pixel, each row offset by its own bitmap's stride, because
        ' strides include row padding. With a stride of 12, row 2 and column 3 is byte 27.
        For i = 0 To img.Height - 1
            For j As Integer = 0 To img.Width - 1
                System.Runtime.InteropServices.Marshal.WriteByte(bmData.Scan0(), (bmData.Stride * i) + j, System.Runtime.InteropServices.Marshal.ReadByte(bmOrigData.Scan0(), (bmOrigData.Stride * i) + j))
            Next j
        Next
        CType(img, Bitmap).UnlockBits(bmOrigData)
        bmp.UnlockBits(bmData)
        ' Every ".gif" in the path is replaced, so map.gif becomes mapnew.gif.
        SPath2 = sPath.Replace(".gif", "new.gif")
        img.Save(SPath2, Imaging.ImageFormat.Gif)

        ' clean up:
        img.Dispose()
        img = bmp
        pal = img.Palette

    End Sub
    Public Function BitmapToIcon(ByVal value As Bitmap) As Icon
        ' GetHicon makes a native icon handle from a copy of the bitmap, and FromHandle wraps that
        ' handle in an Icon.
        Dim pointer As IntPtr = (New Bitmap(value)).GetHicon()
        Dim result As Icon = System.Drawing.Icon.FromHandle(pointer)
        Return result
    End Function
    Private Function SetTransparentColor(ByRef SrcPal As System.Drawing.Imaging.ColorPalette, ByVal nColors As Integer, ByVal cT As System.Drawing.Color) As System.Drawing.Imaging.ColorPalette
        ' this function sets the transparent color entry in a pallette handed to it.
        ' there are never really any tranparent colors in a color pallette, so we'll set
        ' all pixels to no-transparent (alpha=255) and then set the transparent pixels
        ' to alpha=0
        Dim i As Integer
        Dim cP As System.Drawing.Color
        Dim entries() As System.Drawing.Color = SrcPal.Entries
        ' The loop runs from 0 to nColors inclusive, so nColors 255 visits 256 entries. The
        ' palette must hold at least nColors + 1 entries.
        For i = 0 To nColors
            cP = entries(i)
            ' find the transparent color
            If cP.R = cT.R And cP.G = cT.G And cP.B = cT.B Then
                ' set it to be transparent
                SrcPal.Entries(i) = Color.FromArgb(0, cP.R, cP.G, cP.B)
            Else
                ' Matches compare only R, G and B, so an entry's old alpha plays no part. Every
                ' entry visited is set fully opaque or fully transparent.
                SrcPal.Entries(i) = Color.FromArgb(255, cP.R, cP.G, cP.B)
            End If
        Next i
        Return SrcPal
    End Function

End Module
