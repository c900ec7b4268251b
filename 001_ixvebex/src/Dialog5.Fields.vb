' Declares the dialog form's constructor, its disposal, and the private state its other code
' shares: background workers, a UI timer, lookup tables keyed by string, a default MongoDB
' connection string, and PDF position data.
Imports MongoDB.Bson
Imports MongoDB.Bson.Serialization
Imports MongoDB.Driver
Imports MongoDB.Driver.Builders
Imports MongoDB.Driver.Linq
Imports MongoDB.Driver.GridFS
Imports System.ComponentModel
Imports System.Threading


Partial Public Class Dialog5
    Inherits System.Windows.Forms.Form

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.

    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Finally makes the base form's disposal run even if disposing the components throws.
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer

    Dim myClickId As String = ""
    Dim ccverr As String = ""
    ''' <summary>
    ''' Starts as a boxed Cancel result.
    ''' </summary>
    Dim dr As Object = DialogResult.Cancel
    Dim bgw As New System.ComponentModel.BackgroundWorker
    Dim usi As New Dictionary(Of String, proces.oUser)
    ''' <summary>
    ''' Enumerates entries in sorted key order.
    ''' </summary>
    Dim acs As New SortedDictionary(Of String, proces.oAcs)
    Dim htm As New Dictionary(Of String, proces.oHtm)

    Dim dels As New List(Of ObjectId)
    Dim mySy As New proces.oSy
    Dim spvtips As New List(Of String)
    Dim defconn As Object = "mongodb://localhost/ixvebex"
    Dim mongopath As String = ""
    Dim folddump_gb As Decimal = 0
    Dim mongo_gb As Decimal = 0
    Dim bw As New System.ComponentModel.BackgroundWorker
    Dim searchs As String = ""
    ''' <summary>
    ''' This WinForms timer raises Tick on the UI thread.
    ''' </summary>
    Dim stim As New System.Windows.Forms.Timer
    Dim lastcell As New Point(-1, -1)

    Dim hmessage As Object = ""
    Dim signlocs As New Dictionary(Of String, oPDFtxtpos)
    Dim ciflocs As New Dictionary(Of Int64, Integer())
    ''' <summary>
    ''' Upper bound 1 gives two elements, indexes 0 and 1.
    ''' </summary>
    Dim signpoz(1) As Integer
    Dim mdPDF As String = ""

End Class
