' Stand-in for the COM library Windows Script Host Object Model (IWshRuntimeLibrary), which cannot
' be had outside Windows. It holds only what belrilix6export calls: WshShell.CreateShortcut and
' WshShortcut.TargetPath, read from the .lnk file (Shell Link binary format) without COM.
Imports System.IO
Imports System.Text

Namespace IWshRuntimeLibrary

    Public Class WshShell

        Public Function CreateShortcut(PathLink As String) As Object
            Return New WshShortcut(PathLink)
        End Function

    End Class

    Public Class WshShortcut

        Public ReadOnly Property TargetPath As String = ""

        Friend Sub New(pathLink As String)
            If File.Exists(pathLink) Then TargetPath = ReadTarget(File.ReadAllBytes(pathLink))
        End Sub

        ''' <summary>
        ''' Header (76 bytes, LinkFlags at 0x14), then the LinkTargetIDList when flag 0x1 is set,
        ''' then the LinkInfo when flag 0x2 is set: the target is LocalBasePath (or the network
        ''' share name) followed by CommonPathSuffix.
        ''' </summary>
        Private Shared Function ReadTarget(b As Byte()) As String
            If b.Length < 76 OrElse BitConverter.ToInt32(b, 0) <> &H4C Then Throw New InvalidDataException("Not a shell link file")
            Dim flags As Integer = BitConverter.ToInt32(b, &H14)
            Dim p As Integer = 76
            If (flags And 1) <> 0 Then p += 2 + BitConverter.ToUInt16(b, p)
            If (flags And 2) = 0 Then Return ""
            Dim headerSize As Integer = BitConverter.ToInt32(b, p + 4)
            Dim infoFlags As Integer = BitConverter.ToInt32(b, p + 8)
            Dim basePath As String = ""
            Dim suffix As String
            If headerSize >= &H24 Then
                If (infoFlags And 1) <> 0 Then basePath = ReadZ(b, p + BitConverter.ToInt32(b, p + &H1C), True)
                suffix = ReadZ(b, p + BitConverter.ToInt32(b, p + &H20), True)
            Else
                If (infoFlags And 1) <> 0 Then basePath = ReadZ(b, p + BitConverter.ToInt32(b, p + &H10), False)
                suffix = ReadZ(b, p + BitConverter.ToInt32(b, p + &H18), False)
            End If
            If (infoFlags And 1) = 0 AndAlso (infoFlags And 2) <> 0 Then
                Dim net As Integer = p + BitConverter.ToInt32(b, p + &H14)
                basePath = ReadZ(b, net + BitConverter.ToInt32(b, net + 8), False)
                If suffix <> "" Then basePath &= "\"
            End If
            Return basePath & suffix
        End Function

        Private Shared Function ReadZ(b As Byte(), start As Integer, unicode As Boolean) As String
            Dim e As Integer = start
            If unicode Then
                Do While e + 1 < b.Length AndAlso (b(e) <> 0 OrElse b(e + 1) <> 0)
                    e += 2
                Loop
                Return Encoding.Unicode.GetString(b, start, e - start)
            End If
            Do While e < b.Length AndAlso b(e) <> 0
                e += 1
            Loop
            Return Encoding.Default.GetString(b, start, e - start)
        End Function

    End Class

End Namespace
