' Locates a company's accounting database and runs commands against it. sagaconn finds the
' installation either at a given location or by scanning drive letters C to Z and then a Desktop
' shortcut. It reads the company's row from FIRME.DBF through the Visual FoxPro OLE DB provider
' and returns either an open FoxPro or Firebird ODBC connection or an error string, so callers
' must test the result's type. DbExecute sends commands on such a connection, padding INSERTs into
' two note tables with required columns cached in nullcols and nullvals.
Imports System.IO
Imports System.Text.RegularExpressions

Partial Public Class Form1
    Inherits Form

    ''' <summary>
    ''' Picks the command type by the connection's runtime type name. On OLE DB it may rewrite an
    ''' INSERT, then returns ExecuteScalar's first value when the text ends with "AS Id" and the
    ''' affected-row count otherwise.
    ''' </summary>
    Private Function DbExecute(ByVal q As String, ByVal c As Object, ParamArray ps() As Object)
        If c.GetType().Name = "OleDbConnection" Then
            ' Group 1 is the table and group 2 the column list up to the first ") VALUES (". Group
            ' 3 balances parentheses with the d stack and skips quoted strings with doubled
            ' quotes, and (?(d)(?!)) fails if any are left open. For VALUES ('a)', f(1)), group 3
            ' is "'a)', f(1)".
            Dim m_insert As Match = New Regex("INSERT INTO (\w+) \((.+?)\) VALUES \(((?>'(?:''|[^'])*'|[^()']+|\((?<d>)|\)(?<-d>))*(?(d)(?!)))\)", RegexOptions.IgnoreCase Or RegexOptions.Singleline).Match(q)
            If m_insert.Success Then
                Dim tbl As String = m_insert.Groups(1).Value
                ' Only these two tables get padded; every other INSERT passes through unchanged.
                If Array.IndexOf({"AccountingNoteParents", "AccountingNotes"}, tbl) >= 0 Then
                    Dim clist As String = m_insert.Groups(2).Value
                    Dim carr() As String = clist.Split(CChar(","))
                    Dim vlist As String = m_insert.Groups(3).Value
                    Dim ccols As New List(Of String)
                    ' Column names are split on commas and trimmed so they compare equal to the
                    ' schema names below.
                    For i = 0 To carr.Length - 1
                        ccols.Add(carr(i).Trim)
                    Next
                    ' The missing-column list is built once per table from the column list of the
                    ' first INSERT seen, then reused for every later INSERT into that table.
                    If Not nullcols.ContainsKey(tbl) Then
                        nullcols.Add(tbl, New List(Of String)())
                        nullvals.Add(tbl, New List(Of String)())
                        ' Finds non-nullable columns without a default, excluding Id and timestamp
                        ' columns, which an INSERT must supply itself.
                        Dim r = DbQuery("SELECT COLUMN_NAME FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_SCHEMA='dbo' AND TABLE_NAME='" & tbl & "' AND IS_NULLABLE='NO' AND COLUMN_DEFAULT IS NULL AND COLUMN_NAME<>'Id' AND DATA_TYPE<>'timestamp'", c)
                        Do While r.Read()
                            Dim n = r("COLUMN_NAME").ToString().Trim
                            If Not ccols.Contains(n) Then
                                nullcols(tbl).Add(n)
                                ' Each missing column is filled with the literal 0.
                                nullvals(tbl).Add("0")
                            End If
                        Loop
                        r.Close()
                    End If
                    If nullcols(tbl).Count > 0 Then
                        ' String Replace extends both lists in place. With clist "A, B", vlist "1,
                        ' 2" and missing column C, this gives "A, B, C" and "1, 2, 0". Replace
                        ' changes every occurrence of that text in q.
                        q = q.Replace(clist, clist & ", " & String.Join(", ", nullcols(tbl).ToArray))
                        q = q.Replace(vlist, vlist & ", " & String.Join(", ", nullvals(tbl).ToArray))
                    End If
                End If
            End If
            If q.EndsWith("AS Id") Then
                Return DbParams(New OleDb.OleDbCommand(q, c), ps).ExecuteScalar
            Else
                Return DbParams(New OleDb.OleDbCommand(q, c), ps).ExecuteNonQuery
            End If
        Else
            ' The ODBC (Firebird) path never rewrites the text and always returns the affected-row
            ' count.
            Return DbParams(New Odbc.OdbcCommand(q, c), ps).ExecuteNonQuery
        End If
    End Function

    ''' <summary>
    ''' Returns an open connection on success, or the accumulated error text. A blank loc falls back
    ''' to the current firm's location. loc is used as a prefix to file names, so it must end with a
    ''' path separator.
    ''' </summary>
    Public Function sagaconn(Optional ByVal loc As String = "")
        ' Reset on every call. It is set again if sps.exe sits at the given location or if the
        ' company is found in the second folder search.
        IsPostSale = False
        Dim result
        ' Starting as Nothing lets the Catch blocks tell whether a connection or reader exists to
        ' close.
        Dim conn = Nothing
        Dim crs = Nothing
        Dim folderpath = ""
        Dim drive = "C"
        ' Drive letter and this suffix are concatenated, so "C" & folder forms a full path.
        Dim folder = ":\SAGA C.3.0"
        Dim err = ""
        Dim errs = ""
        Dim foldfound = False
        Dim foundfirma = False

        If loc = "" Then
            loc = _currentFirm.Location
        End If

        If File.Exists(loc & "FIRME.DBF") Then
            ' For loc "D:\X\", GetDirectoryName gives "D:\X", the FoxPro data source.
            drive = Path.GetDirectoryName(loc & "FIRME.DBF")
            folderpath = drive
            foldfound = True
            Try
                conn = New OleDb.OleDbConnection("Provider=VFPOLEDB.1;Data Source=" & drive)
                conn.Open()
                If err = "" Then
                    ' The highest cod comes first, so only the newest matching row is used. This
                    ' branch, unlike the search branches, does not filter on blocat.
                    crs = DbQuery("SELECT cale,isfb,cs FROM FIRME WHERE cod_fiscal='" & _currentFirm.Id & "' ORDER BY cod DESC", conn)
                    If crs.Read Then
                        foundfirma = True
                        If File.Exists(loc & "sps.exe") Then
                            IsPostSale = True
                        End If
                        ' cale names the company's subfolder, and the final connection opens
                        ' there.
                        drive &= "\" & crs("cale").ToString
                        ' A positive isfb stores cs in errs, which later selects the Firebird
                        ' branch and supplies its database location.
                        If crs("isfb") > 0 Then errs = crs("cs").ToString.Trim
                    Else
                        err &= "Firma " & _currentFirm.Id & " nedefinită în SAGA la locația selectată (" & drive & "). "
                    End If
                    crs.Close()
                    conn.Close()
                End If
            Catch ex As Exception
                ' An exception replaces any earlier error text instead of appending to it.
                err = drive & "FIRME.DBF - " & ex.Message
                If crs IsNot Nothing Then crs.Close()
                If conn IsNot Nothing Then conn.Close()
            End Try

        Else

            ' A non-blank location without FIRME.DBF is an error. The drive search runs only when
            ' loc, after the fallback, is empty or a single space.
            If loc <> "" AndAlso loc <> " " Then
                err &= "SAGA inexistentă la locația selectată (" & loc & "). "
            Else

                'cauta SAGA C
                Do Until Asc(drive) > Asc("Z") Or foldfound
                    ' Steps the letter from C toward Z (Chr(Asc("C")+1) is "D") until the folder
                    ' exists or Z is passed.
                    If Directory.Exists(drive & folder) Then
                        foldfound = True
                    Else
                        drive = Chr(Asc(drive) + 1)
                    End If
                Loop

                If Not foldfound Then
                    ' Fallback: a shortcut's target directory becomes folder, and drive is emptied
                    ' so drive & folder is just that directory.
                    Dim scut$ = Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory) & "\SAGA C.3.0..lnk"
                    If File.Exists(scut) Then
                        Try
                            Dim objShell = New IWshRuntimeLibrary.WshShell()
                            Dim lnk = DirectCast(objShell.CreateShortcut(scut), IWshRuntimeLibrary.WshShortcut)
                            drive = ""
                            folder = Path.GetDirectoryName(lnk.TargetPath)
                            foldfound = True
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(lnk)
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(objShell)
                        Catch ex As Exception
                            ' A non-empty err also skips the FIRME query below through the If err
                            ' = "" check.
                            err &= ex.Message & Environment.NewLine
                        End Try
                    End If
                End If

                If foldfound Then
                    drive &= folder
                    folderpath = drive

                    Try
                        conn = New OleDb.OleDbConnection("Provider=VFPOLEDB.1;Data Source=" & drive)
                        conn.Open()
                        If err = "" Then
                            ' blocat=0 leaves out blocked company rows.
                            crs = DbQuery("SELECT cale,isfb,cs FROM FIRME WHERE cod_fiscal='" & _currentFirm.Id & "' AND blocat=0 ORDER BY cod DESC", conn)
                            If crs.Read Then
                                foundfirma = True
                                drive &= "\" & crs("cale").ToString
                                If crs("isfb") > 0 Then errs = crs("cs").ToString.Trim
                            Else
                                err &= "Firma " & _currentFirm.Id & " nedefinită în SAGA C (" & drive & "). "
                            End If
                            crs.Close()
                            conn.Close()
                        End If
                    Catch ex As Exception
                        err = drive & " - " & ex.Message
                        If crs IsNot Nothing Then crs.Close()
                        If conn IsNot Nothing Then conn.Close()
                    End Try
                Else
                    err &= "Folderul """ & folder & """ nu există pe niciun disk și nici scurtătura nu există pe Desktop." & Environment.NewLine
                End If

                'cauta SAGA PS
                If Not foundfirma Then
                    ' The second search collects its own errors. A success clears the first
                    ' search's errors, and failures are appended at the end.
                    Dim err2 = ""
                    drive = "C"
                    folder = ":\SAGA PS.3.0"
                    foldfound = False
                    Do Until Asc(drive) > Asc("Z") Or foldfound
                        If Directory.Exists(drive & folder) Then
                            foldfound = True
                        Else
                            drive = Chr(Asc(drive) + 1)
                        End If
                    Loop

                    If Not foldfound Then
                        Dim scut$ = Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory) & "\SAGA PS.3.0..lnk"
                        If File.Exists(scut) Then
                            Try
                                Dim objShell = New IWshRuntimeLibrary.WshShell()
                                Dim lnk = DirectCast(objShell.CreateShortcut(scut), IWshRuntimeLibrary.WshShortcut)
                                drive = ""
                                folder = Path.GetDirectoryName(lnk.TargetPath)
                                foldfound = True
                                System.Runtime.InteropServices.Marshal.ReleaseComObject(lnk)
                                System.Runtime.InteropServices.Marshal.ReleaseComObject(objShell)
                            Catch ex As Exception
                                err2 &= ex.Message & Environment.NewLine
                            End Try
                        End If
                    End If

                    If foldfound Then
                        drive &= folder
                        folderpath = drive
                        Try
                            conn = New OleDb.OleDbConnection("Provider=VFPOLEDB.1;Data Source=" & drive)
                            conn.Open()
                            If err2 = "" Then
                                crs = DbQuery("SELECT cale,isfb,cs FROM FIRME WHERE cod_fiscal='" & _currentFirm.Id & "' AND blocat=0 ORDER BY cod DESC", conn)
                                If crs.Read Then
                                    ' Finding the company here discards the errors from the first
                                    ' search and marks the result as the second variant.
                                    err = ""
                                    foundfirma = True
                                    IsPostSale = True
                                    drive &= "\" & crs("cale").ToString
                                    If crs("isfb") > 0 Then errs = crs("cs").ToString.Trim
                                Else
                                    err2 &= "Firma " & _currentFirm.Id & " nedefinită în SAGA PS (" & drive & "). "
                                End If
                                crs.Close()
                                conn.Close()
                            End If
                        Catch ex As Exception
                            err2 = drive & " - " & ex.Message
                            If crs IsNot Nothing Then crs.Close()
                            If conn IsNot Nothing Then conn.Close()
                        End Try
                    Else
                        err2 &= "Folderul """ & folder & """ nu există pe niciun disk și nici scurtătura nu există pe Desktop." & Environment.NewLine
                    End If

                    err &= err2
                End If
            End If
        End If

        ' Only a found company gets a final connection. Otherwise the result is the error text.
        If foundfirma Then
            'test null
            If errs = "" Then
                Try
                    conn = New OleDb.OleDbConnection("Provider=VFPOLEDB.1;Data Source=" & drive)
                    conn.Open()
                    ' Not an INSERT, so DbExecute passes it straight to ExecuteNonQuery. The
                    ' connection is left open and returned.
                    DbExecute("Set NULL OFF", conn)
                Catch ex As Exception
                    err = drive & " - " & ex.Message
                End Try
            Else
                ' The client DLL from the installation folder is used when present.
                If File.Exists(folderpath & "\FbClient\fbclient.dll") Then
                    ' Inserts the port after the host while keeping the drive colon. "srv:C:\DB"
                    ' becomes "srv:C=\DB", then "srv/3060:C=\DB", then "srv/3060:C:\DB".
                    errs = errs.Replace(":\", "=\").Replace(":", "/3060:").Replace("=\", ":\")
                    conn = New Odbc.OdbcConnection("DRIVER=Firebird/InterBase(r) driver;UID=SYSDBA;PWD=<SAGA_FIREBIRD_PASSWORD>;DBNAME=" & errs & "\cont_baza.fdb;Client=" & folderpath & "\FbClient\fbclient.dll;")
                Else
                    conn = New Odbc.OdbcConnection("DRIVER=Firebird/InterBase(r) driver;UID=SYSDBA;PWD=<FIREBIRD_PASSWORD>;DBNAME=" & errs & "\cont_baza.fdb;")
                End If
                Try
                    conn.Open()
                Catch ex As Exception
                    err = errs & " - " & ex.Message
                End Try
            End If
        End If

        ' Any error text wins, even if a connection was opened, so the caller gets either an open
        ' connection or a String, never both.
        If err = "" Then
            result = conn
        Else
            result = err
        End If
        Return result
    End Function

End Class
