Imports MongoDB.Bson
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class Dialog5
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Each Friend WithEvents field lets any method of this class with a Handles clause naming it
    ''' be attached to its events when the field is assigned, and detached when the field is
    ''' reassigned or set to Nothing. Friend makes it reachable from other code in the same
    ''' assembly.
    ''' </summary>
    Friend WithEvents btndbrestaurare As System.Windows.Forms.Button
    Friend WithEvents ierez As System.Windows.Forms.Label
    Friend WithEvents conndefault As System.Windows.Forms.PictureBox
    Friend WithEvents conncopy As System.Windows.Forms.PictureBox
    ''' <summary>
    ''' A TextBox returns String.Empty, not Nothing, from Text when it is empty, so code reading
    ''' connet.Text always gets a string.
    ''' </summary>
    Friend WithEvents connet As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents pweye As System.Windows.Forms.Label
    Friend WithEvents onrcpweye As System.Windows.Forms.Label
    Friend WithEvents Label26 As System.Windows.Forms.Label
    ''' <summary>
    ''' While ThreeState is False, a CheckBox's Checked value is just True or False. Setting Checked
    ''' from code raises CheckedChanged just as a click does.
    ''' </summary>
    Friend WithEvents savedit As System.Windows.Forms.CheckBox
    Friend WithEvents lastdump As System.Windows.Forms.Label
    Friend WithEvents folddump As System.Windows.Forms.TextBox
    ''' <summary>
    ''' A ComboBox reports SelectedIndex as -1 and SelectedItem as Nothing when no item is chosen,
    ''' so code reading perddump must allow for that case.
    ''' </summary>
    Friend WithEvents perddump As System.Windows.Forms.ComboBox
    Friend WithEvents freesp As System.Windows.Forms.Label
    Friend WithEvents Label39 As System.Windows.Forms.Label
    Friend WithEvents Label40 As System.Windows.Forms.Label
    ''' <summary>
    ''' Any masking of a TextBox through PasswordChar or UseSystemPasswordChar changes only what is
    ''' drawn. Text still returns the characters as typed.
    ''' </summary>
    Friend WithEvents fsmspass As System.Windows.Forms.TextBox
    Friend WithEvents fsmsgw As System.Windows.Forms.ComboBox
    Friend WithEvents smspweye As System.Windows.Forms.Label
    Friend WithEvents Label41 As System.Windows.Forms.Label
    Friend WithEvents fsmssender As System.Windows.Forms.TextBox
    ''' <summary>
    ''' Controls on a TabPage stay in its Controls collection and keep their values while another
    ''' tab is selected.
    ''' </summary>
    Friend WithEvents TabPage4 As System.Windows.Forms.TabPage
    Friend WithEvents btnaddacc As System.Windows.Forms.Button
    ''' <summary>
    ''' When AllowUserToAddRows is True, which is the default, a DataGridView's Rows count includes
    ''' the empty new row at the end, so a loop over Rows meets one row with no data.
    ''' </summary>
    Friend WithEvents DataGridView4 As System.Windows.Forms.DataGridView
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents acccifcrt As System.Windows.Forms.ComboBox
    Friend WithEvents btnrevocareacc As System.Windows.Forms.Button
    Friend WithEvents btnsaveacc As System.Windows.Forms.Button
    Friend WithEvents Label44 As System.Windows.Forms.Label
    Friend WithEvents acctip As System.Windows.Forms.ComboBox
    Friend WithEvents Label42 As System.Windows.Forms.Label
    Friend WithEvents accsignkey As System.Windows.Forms.ComboBox
    Friend WithEvents Label45 As System.Windows.Forms.Label
    Friend WithEvents Label43 As System.Windows.Forms.Label
    Friend WithEvents accsumcrt As System.Windows.Forms.ComboBox
    ''' <summary>
    ''' A ContextMenuStrip appears only when it is assigned to a control's ContextMenuStrip property
    ''' or when Show is called on it. The ToolStripMenuItem fields that follow raise Click the way
    ''' buttons do.
    ''' </summary>
    Friend WithEvents MenuAcs As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents AcsSterge As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Though named like a button, btnmodacc is a ToolStripMenuItem, so its handlers bind to
    ''' ToolStripItem.Click and it has no Button members such as DialogResult.
    ''' </summary>
    Friend WithEvents btnmodacc As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents extcopy As System.Windows.Forms.PictureBox
    ''' <summary>
    ''' A LinkLabel opens nothing by itself: a click only raises LinkClicked, and any action comes
    ''' from a handler.
    ''' </summary>
    Friend WithEvents LinkDetalii As System.Windows.Forms.LinkLabel
    Friend WithEvents mailconn As System.Windows.Forms.Label
    ''' <summary>
    ''' With the default DropDown style, a ComboBox accepts typed text that is not among its Items,
    ''' so Text can hold a value no item matches while SelectedIndex stays -1.
    ''' </summary>
    Friend WithEvents daysdump As System.Windows.Forms.ComboBox
    Friend WithEvents Label49 As System.Windows.Forms.Label
    Friend WithEvents pasvcui As System.Windows.Forms.CheckBox
    Friend WithEvents efatest As System.Windows.Forms.CheckBox
    Friend WithEvents iofolderreset As System.Windows.Forms.PictureBox
    ''' <summary>
    ''' A TextBox does no path checking, so iofolder can hold any text, whether or not such a folder
    ''' exists.
    ''' </summary>
    Friend WithEvents iofolder As System.Windows.Forms.TextBox
    Friend WithEvents Label50 As System.Windows.Forms.Label
    Friend WithEvents fimp As System.Windows.Forms.CheckBox
    Friend WithEvents fistrict As System.Windows.Forms.CheckBox
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents fvet As System.Windows.Forms.CheckBox
    Friend WithEvents fvem As System.Windows.Forms.CheckBox
    Friend WithEvents fvac As System.Windows.Forms.CheckBox
    Friend WithEvents fvsp As System.Windows.Forms.CheckBox
    Friend WithEvents fvtr As System.Windows.Forms.CheckBox
    Friend WithEvents fvfa As System.Windows.Forms.CheckBox
    Friend WithEvents fvde As System.Windows.Forms.CheckBox
    Friend WithEvents accanvas As System.Windows.Forms.Label
    ''' <summary>
    ''' In an unbound grid, a DataGridViewTextBoxColumn cell whose value was never set holds
    ''' Nothing, so calling Value.ToString() on it throws NullReferenceException.
    ''' </summary>
    Friend WithEvents cif As System.Windows.Forms.DataGridViewTextBoxColumn
    ''' <summary>
    ''' One ToolTip component serves all controls. Text is set per control with SetToolTip, not on
    ''' the control itself.
    ''' </summary>
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents fvmf As System.Windows.Forms.CheckBox
    Friend WithEvents usid As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents usnume As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents btncleanup As System.Windows.Forms.Button
    Friend WithEvents TabPage5 As System.Windows.Forms.TabPage
    Friend WithEvents GroupPDF As System.Windows.Forms.GroupBox
    Friend WithEvents formattrdefault As System.Windows.Forms.PictureBox
    Friend WithEvents fpantr As System.Windows.Forms.Panel
    ''' <summary>
    ''' A RichTextBox keeps formatted content in Rtf and plain content in Text. Assigning Text drops
    ''' any formatting that was set through Rtf.
    ''' </summary>
    Friend WithEvents formtr As System.Windows.Forms.RichTextBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents formatfadefault As System.Windows.Forms.PictureBox
    Friend WithEvents fpanfa As System.Windows.Forms.Panel
    Friend WithEvents formfa As System.Windows.Forms.RichTextBox
    Friend WithEvents Label48 As System.Windows.Forms.Label
    Friend WithEvents formatrecpdefault As System.Windows.Forms.PictureBox
    Friend WithEvents fpanrecp As System.Windows.Forms.Panel
    Friend WithEvents formrecp As System.Windows.Forms.RichTextBox
    Friend WithEvents Label37 As System.Windows.Forms.Label
    Friend WithEvents Label35 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents vdtch As System.Windows.Forms.CheckBox
    ''' <summary>
    ''' Value must lie between MinDate and MaxDate, or setting it throws
    ''' ArgumentOutOfRangeException.
    ''' </summary>
    Friend WithEvents vdata As System.Windows.Forms.DateTimePicker
    Friend WithEvents vtip As System.Windows.Forms.ComboBox
    Friend WithEvents formdshelp As System.Windows.Forms.PictureBox
    Friend WithEvents formatspvfdefault As System.Windows.Forms.PictureBox
    Friend WithEvents formatdecldefault As System.Windows.Forms.PictureBox
    Friend WithEvents fpanspv As System.Windows.Forms.Panel
    Friend WithEvents formspvf As System.Windows.Forms.RichTextBox
    Friend WithEvents fpandecl As System.Windows.Forms.Panel
    Friend WithEvents formdecl As System.Windows.Forms.RichTextBox
    Friend WithEvents vcifs As System.Windows.Forms.TextBox
    Friend WithEvents vstop As System.Windows.Forms.ComboBox
    Friend WithEvents vstart As System.Windows.Forms.ComboBox
    ''' <summary>
    ''' A Button raises Click when it is activated from the keyboard as well as by the mouse. It
    ''' also raises Click on Enter if it is the form's AcceptButton.
    ''' </summary>
    Friend WithEvents btnexportPDF As System.Windows.Forms.Button
    Friend WithEvents btnimportPDF As System.Windows.Forms.Button
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents Label34 As System.Windows.Forms.Label
    Friend WithEvents Label33 As System.Windows.Forms.Label
    Friend WithEvents Label36 As System.Windows.Forms.Label
    Friend WithEvents extpdfs As System.Windows.Forms.CheckBox
    Friend WithEvents autoexpf As System.Windows.Forms.CheckBox
    Friend WithEvents extxmls As System.Windows.Forms.CheckBox
    Friend WithEvents extzips As System.Windows.Forms.CheckBox
    Friend WithEvents GroupDB As System.Windows.Forms.GroupBox
    Friend WithEvents Label51 As System.Windows.Forms.Label
    Friend WithEvents Label47 As System.Windows.Forms.Label
    Friend WithEvents Label28 As System.Windows.Forms.Label
    Friend WithEvents firez As System.Windows.Forms.Label
    Friend WithEvents GroupImport As System.Windows.Forms.GroupBox
    Friend WithEvents vsfolder As System.Windows.Forms.PictureBox
    Friend WithEvents sfolderreset As System.Windows.Forms.PictureBox
    Friend WithEvents sfolder As System.Windows.Forms.TextBox
    Friend WithEvents Label23 As System.Windows.Forms.Label
    Friend WithEvents vtfolder As System.Windows.Forms.PictureBox
    Friend WithEvents tfolderreset As System.Windows.Forms.PictureBox
    Friend WithEvents tfolder As System.Windows.Forms.TextBox
    Friend WithEvents Label38 As System.Windows.Forms.Label
    ''' <summary>
    ''' NumericUpDown.Value is a Decimal kept between Minimum and Maximum. Assigning an out-of-range
    ''' value from code throws ArgumentOutOfRangeException, while typed input is clamped to the
    ''' nearer limit when validated.
    ''' </summary>
    Friend WithEvents elimit As System.Windows.Forms.NumericUpDown
    Friend WithEvents retres As System.Windows.Forms.CheckBox
    Friend WithEvents connsec As System.Windows.Forms.PictureBox
    ''' <summary>
    ''' Setting Enabled to False on a GroupBox disables every control inside it, and their Enabled
    ''' properties read False until the group is enabled again.
    ''' </summary>
    Friend WithEvents GroupSec As System.Windows.Forms.GroupBox
    Friend WithEvents fvre As System.Windows.Forms.CheckBox
    ''' <summary>
    ''' A PictureBox raises Click like other controls, and its Image is Nothing until one is
    ''' assigned.
    ''' </summary>
    Friend WithEvents vvcifs As System.Windows.Forms.PictureBox
    Friend WithEvents vfuserid As System.Windows.Forms.PictureBox
    Friend WithEvents vfemailnume As System.Windows.Forms.PictureBox
    Friend WithEvents vfemail As System.Windows.Forms.PictureBox
    Friend WithEvents vfadrsbcc As System.Windows.Forms.PictureBox
    Friend WithEvents vfreplyto As System.Windows.Forms.PictureBox
    Friend WithEvents vfsmtp As System.Windows.Forms.PictureBox
    Friend WithEvents vfimap As System.Windows.Forms.PictureBox
    Friend WithEvents vfimapport As System.Windows.Forms.PictureBox
    Friend WithEvents vfsmtpport As System.Windows.Forms.PictureBox
    Friend WithEvents vfsmssender As System.Windows.Forms.PictureBox
    Friend WithEvents vfemailpass As System.Windows.Forms.PictureBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents noeaprob As System.Windows.Forms.CheckBox
    Friend WithEvents fauth As System.Windows.Forms.CheckBox
    Friend WithEvents Linkppa As System.Windows.Forms.LinkLabel
    Friend WithEvents GroupManualEx As System.Windows.Forms.GroupBox
    Friend WithEvents btnlog As System.Windows.Forms.Button
    ''' <summary>
    ''' Clearing or replacing a ComboBox's Items resets SelectedIndex to -1, which raises
    ''' SelectedIndexChanged if an item was selected.
    ''' </summary>
    Friend WithEvents etcumul As System.Windows.Forms.ComboBox
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents btnsfolder As System.Windows.Forms.Button
    Friend WithEvents btntfolder As System.Windows.Forms.Button
    ''' <summary>
    ''' A CheckBox keeps its Checked value while it is disabled or hidden, so code can read it
    ''' whatever Enabled or Visible is.
    ''' </summary>
    Friend WithEvents verif394 As System.Windows.Forms.CheckBox

    ''' <summary>
    ''' Boolean and String fields start as False and Nothing. The *_old and *_changed fields carry
    ''' nothing until code sets them.
    ''' </summary>
    Private retres_old As Boolean
    ''' <summary>
    ''' In VB, = and &lt;&gt; treat a Nothing string as equal to "", so comparing connstring_old
    ''' with an empty Text by = finds no difference, whereas String.Equals would report one.
    ''' </summary>
    Private connstring_old As String
    ''' <summary>
    ''' Closing a form shown with ShowDialog hides it rather than disposing it. If the same instance
    ''' is shown again, these fields keep the values from the earlier showing.
    ''' </summary>
    Private usi_changed As Boolean
    Private mdb_changed As Boolean
    ''' <summary>
    ''' Integer fields start at 0. pg_w and pg_h hold no page size until code assigns them.
    ''' </summary>
    Private pg_w As Integer
    ''' <summary>
    ''' Under Option Strict Off, a Double assigned to pg_w or pg_h is rounded to the nearest even
    ''' integer on a half, so 10.5 becomes 10 and 11.5 becomes 12.
    ''' </summary>
    Private pg_h As Integer

    ''' <summary>
    ''' Declare statements are implicitly Shared, so this needs no instance. The "A" entry point
    ''' takes the directory as an ANSI string, matching the Ansi marshalling that Declare uses by
    ''' default. The directory need not be a drive root. Each ByRef Long is 64 bits wide, so sizes
    ''' above 4 GB are not truncated. All three results are in bytes; in units of 1024^3,
    ''' 21,474,836,480 bytes is 20. Free bytes available to the caller can be smaller than the total
    ''' free bytes when disk quotas apply. A zero return means the call failed, and the ByRef values
    ''' must not be trusted.
    ''' </summary>
    Private Declare Function GetDiskFreeSpaceEx Lib "kernel32" Alias "GetDiskFreeSpaceExA" (ByVal lpDirectoryName As String, _
    ByRef lpFreeBytesAvailableToCaller As Long, ByRef lpTotalNumberOfBytes As Long, _
    ByRef lpTotalNumberOfFreeBytes As Long) As Integer
End Class
