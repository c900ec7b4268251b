<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class Dialog7
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents esel As DataGridViewCheckBoxColumn
    Friend WithEvents cemailfi As DataGridViewTextBoxColumn
    Friend WithEvents ftiptva As ComboBox
    Friend WithEvents Label57 As Label
    Friend WithEvents vfcert As PictureBox
    Friend WithEvents ftpdopfv As CheckBox

    ''' <summary>
    ''' This is the only Public field. The Friend controls are visible only inside the assembly, and
    ''' the Dim fields below are private.
    ''' </summary>
    Public myCf As proces.oCf
    ''' <summary>
    ''' Dim at class level makes a field Private. Point is a structure, so this starts at (0, 0)
    ''' rather than Nothing and can never be tested for Nothing.
    ''' </summary>
    Dim lastcell As Point

    ''' <summary>
    ''' Like the other selection fields below, this keeps its value until it is reassigned. A stale
    ''' value from an earlier click can still be read later.
    ''' </summary>
    Dim myClickVe As proces.oVect
    ''' <summary>
    ''' KeyValuePair is a structure, so this field is never Nothing. Before it is assigned, both Key
    ''' and Value are Nothing, and any code reading them must allow for that.
    ''' </summary>
    Dim myClickVa As KeyValuePair(Of String, String)
    ''' <summary>
    ''' No New is used here, so the list is Nothing until it is assigned. Calling Add or Count
    ''' before that throws NullReferenceException.
    ''' </summary>
    Dim ams As List(Of Long)
    ''' <summary>
    ''' An Integer field starts at 0, so 0 alone cannot tell "never set" apart from a value that was
    ''' actually stored.
    ''' </summary>
    Dim myClickFi As Integer

    ''' <summary>
    ''' This has the same structure default as myClickVa: before the first assignment, Key is
    ''' Nothing and so is the proces.oAbo Value.
    ''' </summary>
    Dim myClickAb As KeyValuePair(Of String, proces.oAbo)
    Dim myClickAc As proces.oAct

    ''' <summary>
    ''' The month names of the vector's "Termen" choice (vter), so a month number 1 to 12 indexes
    ''' its name directly.
    ''' </summary>
    Dim luns() As String = {"", "ianuarie", "februarie", "martie", "aprilie", "mai", "iunie", "iulie", "august", "septembrie", "octombrie", "noiembrie", "decembrie"}
    ''' <summary>
    ''' The list stays Nothing until it is assigned. A Contains or For Each on it before then throws
    ''' NullReferenceException.
    ''' </summary>
    Dim spvtips As New List(Of String)
End Class
