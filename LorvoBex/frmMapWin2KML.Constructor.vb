Option Strict Off
Imports System.ComponentModel

Imports System.Resources
Imports System.Data.OleDb
Imports MapWindow.Interfaces
Imports System.xml
Imports System.Globalization


Partial Public Class frmMapWin2KML
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Layer is ByRef, so any assignment to it here, or through a ByRef parameter it is passed to,
    ''' replaces the caller's variable.
    ''' </summary>
    Public Sub New(ByRef Layer As MapWindow.Interfaces.Layer, ByVal OwnerForm As System.Windows.Forms.Form)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        Initialize(Layer, OwnerForm)
    End Sub

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        ' disposing is False when called from the finalizer; other managed objects may already be
        ' finalized then, so the component container is only disposed on an explicit Dispose.
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        ' Called in both cases so the base form still releases its own resources and child
        ' controls.
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer

    Private _styleId As New List(Of String)
    Private _styleCount As Integer = 2
    ''' <summary>
    ''' Fixed en-US number format, with user overrides ignored (False), so numbers formatted with it
    ''' use "." as the decimal separator whatever culture the machine runs under.
    ''' </summary>
    Private _nfi As System.Globalization.NumberFormatInfo = New System.Globalization.CultureInfo("en-US", False).NumberFormat
    'list of kmlUtil instances
    Private _kmlConversions As New List(Of kmlUtil)
    Private _fileSize As Double = 0


#Region "Registration and License"

    ' The license status
    Private _computerNameValid As Boolean = True
    ''' <summary>
    ''' These start as an unlicensed, non-demo state with an empty info string, an empty error list
    ''' and a zero evaluation count.
    ''' </summary>
    Private m_bValidLicense As Boolean = False
    Private m_bLicenseIsDemo As Boolean = False
    Private m_sLicenseInfo As String = ""
    Private m_iEvalFeatureCount As Integer = 0
    Private m_sErrorList As String = ""

#End Region


#Region "Private Parameters"

    Private m_bNamedImage As Boolean = True

#End Region

End Class
