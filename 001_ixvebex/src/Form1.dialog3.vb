Partial Public Class Form1
    ''' <summary>
    ''' The certificate dialog that proces.initr shows: the default instance of Dialog3, read from
    ''' the UI thread.
    ''' </summary>
    Public Shared ReadOnly Property Dialog3 As Dialog3
        Get
            Return My.Forms.Dialog3
        End Get
    End Property
End Class
