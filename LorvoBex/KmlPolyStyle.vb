''' <summary>
''' Holds one KML polygon style. The constructors turn a fill color, a line color and a transparency
''' percentage into the eight-digit hex strings KML expects, and derive a Key string from them. Both
''' public constructors pass their values to the private constructor routine, so every style built
''' with values gets its hex codes, fill code and key from the same code. The empty constructor
''' leaves the fields unset. The FillColor and LineColor properties expose those hex strings, not
''' the Drawing.Color values.
''' </summary>
Public Class KmlPolyStyle
    Private m_sID As String
    Private m_sTransparency As String
    Private m_iTransparency As Integer
    Private m_FillColor As Drawing.Color
    Private m_LineColor As Drawing.Color
    Private m_sLineColor As String
    Private m_sFillColor As String
    Private m_sLineWidth As String
    Private m_sFill As String
    Private m_sIconPath As String = ""
    Private m_bFill As Boolean
    ''' <summary>
    ''' The key joins the fill hex, line hex, fill code and icon path. ID and LineWidth are not part
    ''' of it, so two styles that differ only in those have the same key.
    ''' </summary>
    Private m_sKey As String

#Region "Constructor"
    Public Sub New()
        'Empty Constructor
    End Sub
    Public Sub New(ByVal ID As String, ByVal Transparency As Integer, ByVal FillColor As Drawing.Color, _
                   ByVal LineColor As Drawing.Color, ByVal LineWidth As String, ByVal iconPath As String, ByVal Fill As Boolean)
        'Set the Transparency Byte and the FillColor and LineColor hex-codes
        constructor(ID, Transparency, FillColor, LineColor, LineWidth, iconPath, Fill)
    End Sub
    ''' <summary>
    ''' Behaves like the full overload, but with no icon path.
    ''' </summary>
    Public Sub New(ByVal ID As String, ByVal Transparency As Integer, ByVal FillColor As Drawing.Color, _
                   ByVal LineColor As Drawing.Color, ByVal LineWidth As String, ByVal Fill As Boolean)
        'Set the Transparency Byte and the FillColor and LineColor hex-codes
        constructor(ID, Transparency, FillColor, LineColor, LineWidth, "", Fill)
    End Sub
    Private Sub constructor(ByVal ID As String, ByVal Transparency As Integer, ByVal FillColor As Drawing.Color, _
                   ByVal LineColor As Drawing.Color, ByVal LineWidth As String, ByVal iconPath As String, ByVal Fill As Boolean)

        'Set the Transparency Byte and the FillColor and LineColor hex-codes

        m_iTransparency = CInt(CType(CDbl(255.0 * (Transparency * 0.01)), String))
        ' Hex gives a single digit below 16, so the pad keeps alpha two characters wide: 10
        ' becomes "A" and then "0A".
        Dim sa As String = Hex(CType(m_iTransparency, String))
        If sa.Length = 1 Then
            sa = "0" & sa
        End If
        Dim sb, sg, sr As String
        sb = Hex(FillColor.B)
        sg = Hex(FillColor.G)
        sr = Hex(FillColor.R)
        If sb.Length = 1 Then
            sb = "0" & sb
        End If
        If sg.Length = 1 Then
            sg = "0" & sg
        End If
        If sr.Length = 1 Then
            sr = "0" & sr
        End If
        ' The order is alpha, blue, green, red. Red 255, green 0 and blue 0 at Transparency 100
        ' give FF0000FF.
        m_sFillColor = sa & sb & sg & sr
        sb = Hex(LineColor.B)
        sg = Hex(LineColor.G)
        sr = Hex(LineColor.R)
        If sb.Length = 1 Then
            sb = "0" & sb
        End If
        If sg.Length = 1 Then
            sg = "0" & sg
        End If
        If sr.Length = 1 Then
            sr = "0" & sr
        End If
        ' The line color reuses the same alpha byte, so one transparency applies to both the fill
        ' and the outline.
        m_sLineColor = sa & sb & sg & sr

        m_FillColor = FillColor
        m_LineColor = LineColor
        m_sID = ID
        m_sLineWidth = LineWidth
        m_sIconPath = iconPath
        m_bFill = Fill
        If m_bFill Then
            m_sFill = "1"
        Else
            m_sFill = "0"
        End If
        ' The key is computed only here, and later property setters leave it as it was built. For
        ' example, fill FF0000FF, line FF000000, Fill True and no icon give FF0000FFFF0000001.
        m_sKey = m_sFillColor & m_sLineColor & m_sFill & iconPath
    End Sub
#End Region

#Region "Properties"
    Public Property ID() As String
        Get
            Return m_sID
        End Get
        Set(ByVal value As String)
            m_sID = value
        End Set
    End Property

    Public Property LineColor() As String
        Get
            'Returns the ARGB hexcode of the LineColor
            Return m_sLineColor
        End Get
        Set(ByVal value As String)
            m_sLineColor = value
        End Set
    End Property

    Public Property FillColor() As String
        Get
            'Returns the ARGB hexcode of the FillColor
            Return m_sFillColor
        End Get
        Set(ByVal value As String)
            m_sFillColor = value
        End Set
    End Property

    Public Property LineWidth() As String
        Get
            Return m_sLineWidth
        End Get
        Set(ByVal value As String)
            m_sLineWidth = value
        End Set
    End Property

    Public Property Fill() As Boolean
        Get
            Return m_bFill
        End Get
        Set(ByVal value As Boolean)
            m_bFill = value
            ' Keeps FillCode in step with Fill as the string "1" or "0".
            If value = True Then : m_sFill = "1" : Else : m_sFill = "0" : End If
        End Set
    End Property
    ''' <summary>
    ''' The setter throws the value away, so the code changes only through Fill or the constructor.
    ''' </summary>
    Public Property FillCode() As String
        Get
            Return m_sFill
        End Get
        Set(ByVal value As String)
            'Do nuttin'
        End Set
    End Property

    ''' <summary>
    ''' This setter also throws the value away, so the key stays as the constructor built it.
    ''' </summary>
    Public Property Key() As String
        Get
            Return m_sKey
        End Get
        Set(ByVal value As String)
            'No! don't set it!
        End Set
    End Property
    Public Property IconPath() As String
        Get
            Return m_sIconPath
        End Get
        Set(ByVal value As String)
            m_sIconPath = value
        End Set
    End Property
#End Region
End Class
