Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Opens the Ciel SQL Server database whose OLE DB connection string is loc, or the firm's
    ''' location when loc is empty (set with Dialog1). Returns the open OleDbConnection, or the
    ''' error text as a String.
    ''' </summary>
    Public Function cielconn(Optional ByVal loc As String = "")
        If loc = "" Then loc = _currentFirm.Location
        If loc = "" Then Return "Conexiunea la baza de date Ciel nu este definită (butonul Locație)."
        Try
            Dim conn As New OleDb.OleDbConnection(loc)
            conn.Open()
            Return conn
        Catch ex As Exception
            Return "Ciel - " & ex.Message
        End Try
    End Function

End Class
