Imports OfficeOpenXml
Imports OfficeOpenXml.Style
Imports OfficeOpenXml.Table

Partial Public Class Dialog7
    Inherits System.Windows.Forms.Form

    ''' <summary>The columns of the "Contracte" sheet, as export() writes them.</summary>
    Private Shared ReadOnly ctrcols As String() = {"CUI", "Tip", "CUI_Partener", "Contract", "Comandă", "Descriere", "Email"}

    ''' <summary>
    ''' Exports the contracts of this company to a "Contracte" sheet with the columns of export(),
    ''' so the file can be read back by btnCtrImport or by import().
    ''' </summary>
    Private Sub btnCtrExport_Click(sender As Object, e As EventArgs) Handles btnCtrExport.Click
        ' The suggested file name carries the company's _id, so _id 123 gives
        ' "contracte_123.xlsx".
        Dim fDialog As New SaveFileDialog With {
            .CheckPathExists = True,
            .Filter = "Fișier Excel|*.xlsx",
            .Title = "Exportă contracte",
            .FileName = "contracte_" & myCf._id & ".xlsx"}
        If fDialog.ShowDialog = Windows.Forms.DialogResult.OK Then
            Dim fi As New System.IO.FileInfo(fDialog.FileName)
            Using ps As New ExcelPackage
                Dim sheet_ctr As ExcelWorksheet = ps.Workbook.Worksheets.Add("Contracte")
                ' The header row takes the ctrcols names in array order, in columns 1 to 7, so a
                ' column's index matches its position in the array.
                Dim titlu As Integer = 1
                sheet_ctr.Row(1).Height = 30
                For Each titl In ctrcols
                    sheet_ctr.Cells(1, titlu).Value = titl
                    titlu += 1
                Next
                ' row_ctr starts on the header row and is increased before each contract is
                ' written, so the first contract lands in row 2 and n contracts end with row_ctr =
                ' n + 1.
                Dim row_ctr As Integer = 1
                For Each myCtr In myCf.ctrs
                    ' A partner CUI of 0 or less is written as an empty cell, and a tip other than
                    ' "P" or "T" leaves the Tip cell empty.
                    Dim pt As Object = ""
                    Dim tip = ""
                    If myCtr.cui_p > 0 Then pt = myCtr.cui_p
                    Select Case myCtr.tip
                        Case "P"
                            tip = "Primit"
                        Case "T"
                            tip = "Trimis"
                    End Select
                    row_ctr += 1
                    Dim i As Integer = 1
                    ' The values must follow the order of ctrcols, because each one goes into the
                    ' next column.
                    For Each aCol In New Object() {myCf._id, tip, pt, myCtr.ctr, myCtr.ord, myCtr.des, myCtr.email}
                        sheet_ctr.Cells(row_ctr, i).Value = aCol
                        i += 1
                    Next
                Next
                ' With no contracts row_ctr stays 1, and Math.Max widens the range to rows 1–2 so
                ' the table still gets a data row; with 3 contracts the range is A1:G4, and 7 is
                ' the number of ctrcols.
                Using rangeData = sheet_ctr.Cells(1, 1, Math.Max(2, row_ctr), 7) ' make sure you get at least 2 rows of cells
                    rangeData.Style.VerticalAlignment = ExcelVerticalAlignment.Center
                    Dim tblRange = sheet_ctr.Tables.Add(rangeData, "tblc")
                    tblRange.TableStyle = TableStyles.Light14
                    tblRange.ShowFilter = True
                End Using
                ps.Workbook.Properties.Title = "Contracte"
                ps.Workbook.Properties.Author = "IxveBex"
                ' When the save fails, the message is reported and the method returns before
                ' Process.Start, so no file is opened.
                Try
                    ps.SaveAs(fi)
                Catch ex As Exception
                    Form1.pr.probleme(ex.Message)
                    Return
                End Try
            End Using
            ' The saved workbook is opened with the shell's default handler for its path.
            Process.Start(fi.FullName)
        End If
    End Sub

    ''' <summary>
    ''' Replaces the contracts of this company with the rows of the "Contracte" sheet, read as
    ''' import() reads them. When the file has a CUI column, only the rows of this company are
    ''' taken. The company is written to the database by savefirma.
    ''' </summary>
    Private Sub btnCtrImport_Click(sender As Object, e As EventArgs) Handles btnCtrImport.Click
        Dim fd As New OpenFileDialog With {
            .CheckFileExists = True,
            .CheckPathExists = True,
            .Filter = "Fișier Excel|*.xlsx",
            .Title = "Importă contracte"}
        If fd.ShowDialog = Windows.Forms.DialogResult.OK Then
            Try
                Using ps As New ExcelPackage(New System.IO.FileInfo(fd.FileName))
                    Dim ex As ExcelWorksheet = ps.Workbook.Worksheets("Contracte")
                    ' A missing sheet, or one with no cells (Dimension is Nothing), stops the
                    ' import before myCf.ctrs is touched.
                    If IsNothing(ex) OrElse IsNothing(ex.Dimension) Then
                        Form1.pr.probleme("Fișierul trebuie să conțină foaia ""Contracte""")
                        Exit Sub
                    End If
                    ' adic maps each known header to its 1-based column, or -1 when it is absent;
                    ' headers must match exactly, and if a header appears twice, the later column
                    ' wins.
                    Dim adic As New Dictionary(Of String, Integer)
                    For Each caz In ctrcols
                        adic.Add(caz, -1)
                    Next
                    For k As Integer = 1 To ex.Dimension.End.Column
                        Dim caz As String = ex.Cells(1, k).Value & ""
                        If adic.ContainsKey(caz) Then adic(caz) = k
                    Next
                    ' Only these three columns are required; the other four are optional.
                    If adic("CUI_Partener") = -1 Or adic("Contract") = -1 Or adic("Email") = -1 Then
                        Form1.pr.probleme("Foaia ""Contracte"" trebuie să conțină cel puțin coloanele CUI_Partener, Contract și Email")
                        Exit Sub
                    End If
                    Dim lctr As New List(Of oCtr)
                    For ic As Integer = 2 To ex.Dimension.End.Row
                        If adic("CUI") > -1 Then
                            Dim idv As Long = 0
                            ' A CUI that doesn't parse gives 0, so the row is skipped unless
                            ' myCf._id is 0.
                            Long.TryParse(ex.Cells(ic, adic("CUI")).Value, idv)
                            If idv <> myCf._id Then Continue For
                        End If
                        Dim ctr As New oCtr
                        If adic("Tip") > -1 Then
                            ' Tip text other than "Primit" or "Trimis" leaves ctr.tip unset.
                            Select Case ex.Cells(ic, adic("Tip")).Value
                                Case "Primit" : ctr.tip = "P"
                                Case "Trimis" : ctr.tip = "T"
                            End Select
                        End If
                        ' An empty or non-numeric partner CUI leaves cui_p at 0, which export
                        ' writes back as an empty cell.
                        Long.TryParse(ex.Cells(ic, adic("CUI_Partener")).Value, ctr.cui_p)
                        ' Appending "" turns an empty cell's Nothing into an empty string.
                        ctr.ctr = ex.Cells(ic, adic("Contract")).Value & ""
                        If adic("Comandă") > -1 Then ctr.ord = ex.Cells(ic, adic("Comandă")).Value & ""
                        If adic("Descriere") > -1 Then ctr.des = ex.Cells(ic, adic("Descriere")).Value & ""
                        ctr.email = ex.Cells(ic, adic("Email")).Value & ""
                        ' Rows without a contract are empty rows of the table.
                        If ctr.ctr <> "" Then lctr.Add(ctr)
                    Next
                    ' The contracts are replaced only after every row has been read, so an
                    ' exception part-way through leaves the existing list unchanged.
                    myCf.ctrs.Clear()
                    myCf.ctrs.AddRange(lctr)
                    fctr.Text = myCf.ctrs.Count
                End Using
            Catch ex As Exception
                ' Any error while opening or reading the file is reported here instead of leaving
                ' the click handler.
                Form1.pr.probleme(ex.Message)
            End Try
        End If
    End Sub
End Class
