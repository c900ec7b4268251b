' Holds the form's shared state for MongoDB queries and the form's own setup and teardown. Shared
' filter definitions pick which documents each record type's query returns, while per-form sort
' definitions set their order. Also kept here are grid cell positions, timers, search and sort
' dictionaries, and a table of Romanian month names.
Imports MongoDB.Bson
Imports MongoDB.Driver
Imports Microsoft.Win32
Imports System.Net.Mail
Imports System.Threading
Imports ExcelLibrary.CompoundDocumentFormat
Imports ExcelLibrary.SpreadSheet
Imports System.Web.HttpUtility
Imports System.ComponentModel
Imports SharpCompress.Archives
Imports SharpCompress.Common
Imports System.Net.Security
Imports System.Security.Cryptography.X509Certificates
Imports System.Security.Authentication

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer

    'gettip liste
    Public Shared pr As New proces
    ''' <summary>
    ''' Ne("hide", True) matches every document whose hide field is not true, including documents
    ''' that have no hide field at all.
    ''' </summary>
    Public Shared myFiltersDe As FilterDefinition(Of proces.oDe) = Builders(Of proces.oDe).Filter.Ne("hide", True)
    Public Shared myFiltersFa As FilterDefinition(Of proces.oFa) = Builders(Of proces.oFa).Filter.Ne("hide", True)
    Public Shared myFiltersTr As FilterDefinition(Of proces.oTr) = Builders(Of proces.oTr).Filter.Ne("hide", True)
    Public Shared myFiltersSp As FilterDefinition(Of proces.oSp) = Builders(Of proces.oSp).Filter.Ne("hide", True)
    Public Shared myFiltersAc As FilterDefinition(Of proces.oAc) = Builders(Of proces.oAc).Filter.Ne("hide", True)
    ''' <summary>
    ''' Keeps every document except the one whose _id is the Int64 value -1.
    ''' </summary>
    Public Shared myFiltersCf As FilterDefinition(Of proces.oCf) = Builders(Of proces.oCf).Filter.Ne("_id", -1L)
    ''' <summary>
    ''' Empty filters put no condition on the query, so every document of these types matches.
    ''' </summary>
    Public Shared myFiltersEt As FilterDefinition(Of proces.oEt) = Builders(Of proces.oEt).Filter.Empty
    Public Shared myFiltersEm As FilterDefinition(Of proces.oEm) = Builders(Of proces.oEm).Filter.Empty
    Public Shared myFiltersLg As FilterDefinition(Of proces.oLg) = Builders(Of proces.oLg).Filter.Empty
    Public mySortDe As SortDefinition(Of proces.oDe) = Builders(Of proces.oDe).Sort.Descending("_id")
    Public mySortFa As SortDefinition(Of proces.oFa) = Builders(Of proces.oFa).Sort.Descending("_id")
    Public mySortTr As SortDefinition(Of proces.oTr) = Builders(Of proces.oTr).Sort.Descending("_id")
    Public mySortCf As SortDefinition(Of proces.oCf) = Builders(Of proces.oCf).Sort.Ascending("firma")
    Public mySortSp As SortDefinition(Of proces.oSp) = Builders(Of proces.oSp).Sort.Descending("_id")
    ''' <summary>
    ''' Orders by prioritate ascending first, and within equal priorities puts the highest _id
    ''' first.
    ''' </summary>
    Public mySortAc As SortDefinition(Of proces.oAc) = Builders(Of proces.oAc).Sort.Ascending("prioritate").Descending("_id")
    Public mySortEt As SortDefinition(Of proces.oEt) = Builders(Of proces.oEt).Sort.Descending("_id")
    Public mySortEm As SortDefinition(Of proces.oEm) = Builders(Of proces.oEm).Sort.Descending("_id")
    Public mySortLg As SortDefinition(Of proces.oLg) = Builders(Of proces.oLg).Sort.Descending("_id")
    ''' <summary>
    ''' Both positions start at (-1,-1), which lies outside any zero-based row and column index.
    ''' </summary>
    Private mycell As New Point(-1, -1)
    Private lastcell As New Point(-1, -1)
    Private mspt As New Point
    Public Shared mytp As Object = ""
    Public Shared myress As New SortedDictionary(Of String, List(Of Long))
    Public Shared myfsearch As New Dictionary(Of String, String)
    Public myfsort As New Dictionary(Of String, oFsort)
    Private Shared ttm As New System.Windows.Forms.Timer
    Private drag_ttm As New System.Windows.Forms.Timer
    Private Shared ttb As String = ""
    ''' <summary>
    ''' Index 0 is empty so a month number maps directly to its name, e.g. numeluni(3) is "martie".
    ''' </summary>
    Private numeluni() As String = {"", "ianuarie", "februarie", "martie", "aprilie", "mai", "iunie", "iulie", "august", "septembrie", "octombrie", "noiembrie", "decembrie"}
    Private WithEvents cav As New ToolStripDropDown

    ''' <summary>
    ''' InitializeComponent creates the designer controls, so any code that touches controls must
    ''' run after this call.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally block makes sure the base form is still disposed even if disposing the
        ' component container throws.
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub
End Class
