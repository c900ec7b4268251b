' Declares the controls of a Windows Forms window and the state its code works with. The controls
' include three combo boxes, four action buttons, check boxes, a progress bar and two grids whose
' columns hold 371/378 amounts per rate and nine ampl/amcasa pairs. The state includes folder
' paths, a cleaned user name, a background worker, lookup arrays, a MongoDB connection string with
' its database handle, and two string-to-list dictionaries. The constructor must call
' InitializeComponent before any control field is used. Dispose releases the component container
' and then always hands off to the base form.
Imports System.ComponentModel
Imports System.Text.RegularExpressions
Imports System.Net.Mail
Imports System.Globalization

Imports OfficeOpenXml
Imports BFB = WK.Libraries.BetterFolderBrowserNS.BetterFolderBrowser
Imports mongo = MongoDB.Driver
Imports bson = MongoDB.Bson


<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Because these fields are declared WithEvents, methods can attach to their events through
    ''' Handles clauses, and reassigning a field moves those handlers to the new control.
    ''' </summary>
    Friend WithEvents ffirma As System.Windows.Forms.ComboBox
    Friend WithEvents fluna As System.Windows.Forms.ComboBox
    Friend WithEvents bexport As System.Windows.Forms.Button
    Friend WithEvents StatusLabel2 As System.Windows.Forms.Label
    Friend WithEvents ProgressIndicator As System.Windows.Forms.ProgressBar
    Friend WithEvents DataGridView1 As System.Windows.Forms.DataGridView
    Friend WithEvents DataGridView2 As System.Windows.Forms.DataGridView
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents bpreluare As System.Windows.Forms.Button
    Friend WithEvents bsalvare As System.Windows.Forms.Button
    Friend WithEvents fiesiri As System.Windows.Forms.CheckBox
    Friend WithEvents bsterge As System.Windows.Forms.Button
    Friend WithEvents HeaderCheckBox As System.Windows.Forms.CheckBox
    ''' <summary>
    ''' These columns follow the same rate-then-account order as afis_conts, one 371 and one 378
    ''' column for each rate in afis_cotas.
    ''' </summary>
    Friend WithEvents wmgest As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Wm371ZeroColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Wm378ZeroColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Wm371FiveColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Wm378FiveColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Wm371NineColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Wm378NineColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Wm371NineteenColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Wm378NineteenColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents fsoft As System.Windows.Forms.ComboBox
    Friend WithEvents fzzero As System.Windows.Forms.CheckBox
    Friend WithEvents NoNuiCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents LocationButton As System.Windows.Forms.Button
    ''' <summary>
    ''' There are nine ampl/amcasa column pairs, the same count as the entries in afis_incas.
    ''' </summary>
    Friend WithEvents amsel As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents IdColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents amgest As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents amclient As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents amacti As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents amcasalei As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents VatZeroColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents VatFiveColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents VatNineColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents VatNineteenColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ampl1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents amcasa1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ampl2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents amcasa2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ampl3 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents amcasa3 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ampl4 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents amcasa4 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ampl5 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents amcasa5 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ampl6 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents amcasa6 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ampl7 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents amcasa7 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ampl8 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents amcasa8 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ampl9 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents amcasa9 As System.Windows.Forms.DataGridViewTextBoxColumn

  ''' <summary>
  ''' Both paths end with a backslash, so a file name can be appended without adding a separator.
  ''' </summary>
  Public AppData As String = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\IxveBex\"
  Public Desktop As String = Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory) & "\"
  Public myUsername As String = Regex.Replace(sysu.GetUsername(Process.GetCurrentProcess.SessionId, True), "[^\w\-_\\ ]", "")

  Private _backgroundWorker As BackgroundWorker
  ''' <summary>
  ''' The value -1 lies outside every valid DataGridView row and column index, so this starting
  ''' point matches no cell.
  ''' </summary>
  Private lastcell As New Point(-1, -1)
  Private guid As String = ""
  ''' <summary>
  ''' Each rate at index i here pairs with the afis_conts entries at 2i and 2i+1. For example, rate
  ''' 9 at index 2 maps to "371_9" and "378_9" at indexes 4 and 5.
  ''' </summary>
  Private afis_cotas() As Integer = {0, 5, 9, 19}
  Private afis_conts() As String = {"371_0", "378_0", "371_5", "378_5", "371_9", "378_9", "371_19", "378_19"}
  Private afis_incas() As String = {"Card", "Avans", "Numerar", "Tichete", "BonVal", "Voucher", "Credit", "Modern", "Altele"}
  ''' <summary>
  ''' The en-US format always uses "." as the decimal separator, whatever the machine's culture is.
  ''' </summary>
  Private _numberFormat As Object = New CultureInfo("en-US").NumberFormat
  Private IsPostSale As Object = False

  Public _currentFirm As CompanyProfile = New CompanyProfile()

  Public myLuna As String = ""
  ''' <summary>
  ''' A Date built from 0 ticks equals Date.MinValue, and both month bounds start there.
  ''' </summary>
  Public selLuna As New Date(0)
  Public selendLuna As New Date(0)
  Public myZzero As Integer = 0

  ''' <summary>
  ''' The handle stays Nothing until it is assigned, so any query made before that assignment fails
  ''' with a null reference.
  ''' </summary>
  Public Database As mongo.IMongoDatabase = Nothing
  ''' <summary>
  ''' With no port given, the driver connects to the default MongoDB port 27017 and opens database
  ''' ixvebex.
  ''' </summary>
  Public myMongo As String = "mongodb://localhost/ixvebex"

  ''' <summary>
  ''' At class level Dim means Private, so both dictionaries start empty and are visible only inside
  ''' Form1.
  ''' </summary>
  Dim nullcols As New Dictionary(Of String, List(Of String))
  Dim nullvals As New Dictionary(Of String, List(Of String))

    ''' <summary>
    ''' InitializeComponent creates the controls and assigns them to the WithEvents fields, so no
    ''' code may touch those fields before this call.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally block makes sure the base form releases its window handle even if disposing
        ' the component container throws.
        Try
            ' The disposing flag is False on the finalizer path, where managed components must not
            ' be touched, so the container is released only on an explicit Dispose.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
