''' <summary>
''' Stand-in for user32.dll's ShowWindow, which bg_print calls to minimise Adobe Reader's window
''' while it prints. Mono has no user32; the reader's stand-in (stubs/print/AcroRd32) hands the PDF
''' to lp and opens no window, so there is nothing to show or hide: the answer is 0, what user32
''' gives for a window that was not visible.
''' </summary>
Partial Public Class proces
    Public Function ShowWindow(ByVal hwnd As Integer, ByVal nCmdShow As Integer) As Integer
        Return 0
    End Function
End Class
