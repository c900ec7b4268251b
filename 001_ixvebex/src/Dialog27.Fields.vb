' Declares the per-instance state shared by Dialog27's partial-class code, builds the designer
' controls in the constructor, and releases them on dispose.
Imports System.Windows.Forms

Partial Public Class Dialog27
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer

    Public iscopy As Boolean = False
    Public iscorectie As Boolean = False

    Dim lines As New List(Of oLine)
    Dim sglns As New Dictionary(Of String, oLine)

    Dim mycui As Long = 0
    Dim sgcui As Long = 0

    Dim loaded As Boolean = False

    Dim myClickRow1 As Object = 0
    Dim myClickRow2 As Object = 0
    Dim myClickRow3 As Object = 0

    ''' <summary>
    ''' Starts at (-1, -1), a pair that no zero-based index can equal.
    ''' </summary>
    Dim lastcell As New Point(-1, -1)

    Dim oldcodDeclarant As String = ""
    Dim oldpartenerComercialcod As String = ""
    Dim oldcodOrgTransport As String = ""
    Dim oldline As New oLine

    Dim codDeclarantRadiere As Boolean = False
    Dim partenerComercialcodRadiere As Boolean = False
    Dim codOrgTransportRadiere As Boolean = False

    ''' <summary>
    ''' This field initializer runs before the constructor body, so Form1.pr.db is read as soon as
    ''' the form is created.
    ''' </summary>
    Dim ex As New exml(New Xml.XmlDocument, Form1.pr.db)

    ''' <summary>
    ''' The en-US format always uses "." as the decimal separator, whatever the machine's regional
    ''' settings.
    ''' </summary>
    Dim nfi As System.Globalization.NumberFormatInfo = New System.Globalization.CultureInfo("en-US").NumberFormat
    Dim zero As String = ""

    Public Sub New()
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' The Finally block makes the base Form cleanup run even if disposing the components
            ' throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub
End Class
