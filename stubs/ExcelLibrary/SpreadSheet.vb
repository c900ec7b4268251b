' Stand-in for the ExcelLibrary library: namespace ExcelLibrary.SpreadSheet, read-only. Workbook.Load
' reads every sheet of an .xls (or .xlsx) file through ExcelDataReader; cells are addressed by
' zero-based row and column, and a cell that holds nothing has Value "".
Imports System.IO
Imports ExcelDataReader

Namespace ExcelLibrary.SpreadSheet

    Public Class Workbook
        Public ReadOnly Property Worksheets As New List(Of Worksheet)

        Public Shared Function Load(file As String) As Workbook
            Using s = IO.File.OpenRead(file)
                Return Load(s)
            End Using
        End Function

        Public Shared Function Load(stream As Stream) As Workbook
            Dim book As New Workbook
            Using reader = ExcelReaderFactory.CreateReader(stream, New ExcelReaderConfiguration With {.LeaveOpen = True})
                Do
                    Dim sheet As New Worksheet
                    While reader.Read()
                        Dim row(reader.FieldCount - 1) As Object
                        For c = 0 To row.Length - 1
                            row(c) = reader.GetValue(c)
                        Next
                        sheet.Cells.Rows.Add(row)
                    End While
                    book.Worksheets.Add(sheet)
                Loop While reader.NextResult()
            End Using
            Return book
        End Function
    End Class

    Public Class Worksheet
        Public ReadOnly Property Cells As New CellCollection
    End Class

    Public Class CellCollection
        Friend ReadOnly Rows As New List(Of Object())

        Default Public ReadOnly Property Item(row As Integer, col As Integer) As Cell
            Get
                If row < Rows.Count AndAlso col < Rows(row).Length AndAlso Rows(row)(col) IsNot Nothing Then Return New Cell(Rows(row)(col))
                Return New Cell("")
            End Get
        End Property

        ''' <summary>Index of the last row holding a value, -1 for an empty sheet.</summary>
        Public ReadOnly Property LastRowIndex As Integer
            Get
                Return Rows.FindLastIndex(Function(r) Array.Exists(r, Function(v) v IsNot Nothing))
            End Get
        End Property
    End Class

    Public Class Cell
        Public ReadOnly Property Value As Object

        Public Sub New(value As Object)
            Me.Value = value
        End Sub
    End Class

End Namespace

Namespace ExcelLibrary.CompoundDocumentFormat
    ''' <summary>Only imported by the project; this type keeps the namespace in the assembly.</summary>
    Public NotInheritable Class ImportsMarker
    End Class
End Namespace

Namespace ExcelLibrary.BinaryFileFormat
    ''' <summary>Only imported by the project; this type keeps the namespace in the assembly.</summary>
    Public NotInheritable Class ImportsMarker
    End Class
End Namespace
