Namespace EventLog
Partial Public Class frmEventLog

	''' <summary>
	''' The designer-generated InitializeComponent must run before any control such as txtEvent is
	''' used.
	''' </summary>
	Public Sub New()
		MyBase.New()

		'This call is required by the Windows Form Designer.
		InitializeComponent()

		'Add any initialization after the InitializeComponent() call

	End Sub

    ''' <summary>
    ''' Sets the window title and shows the form modeless, so the caller keeps running and can keep
    ''' calling DisplayEvent.
    ''' </summary>
    Public Sub Initialize()

        '=======================================================
        'Set the text of the form
        '=======================================================
        Me.Text = "Spotlight Event Log"

        '=======================================================
        'Show the form modeless
        '=======================================================
        Me.Show()

    End Sub

    ''' <summary>
    ''' Each message goes on its own line. For example, after "A", adding "B" gives "A" CRLF "B". If
    ''' the box holds only whitespace, that content is replaced rather than kept.
    ''' </summary>
    Public Sub DisplayEvent(ByVal EventMessage As String)

        '=======================================================
        'Begin
        '=======================================================
        If txtEvent.Text.Trim.Length = 0 Then

            txtEvent.Text = EventMessage

        Else

            txtEvent.Text = txtEvent.Text & vbCrLf & EventMessage

        End If

    End Sub

    Private Sub mnuExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuExit.Click

        '=======================================================
        'Begin
        '=======================================================
        Me.Close()

    End Sub

    Private Sub mnuClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuClear.Click

        '=======================================================
        'Begin
        '=======================================================
        txtEvent.Text = ""

    End Sub

    ''' <summary>
    ''' The menu check state and the form's TopMost setting are kept in step, so each click toggles
    ''' both.
    ''' </summary>
    Private Sub mnuAwaysOnTop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAwaysOnTop.Click

        '=======================================================
        'Begin
        '=======================================================
        mnuAwaysOnTop.Checked = Not mnuAwaysOnTop.Checked
        Me.TopMost = mnuAwaysOnTop.Checked

    End Sub

    ''' <summary>
    ''' Nothing is written if the dialog is cancelled. PlainText saves only the text, without
    ''' rich-text formatting.
    ''' </summary>
    Private Sub mnuSaveAs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSaveAs.Click

        '=======================================================
        'Begin
        '=======================================================
        SaveFileDialog.Filter = "Log Files (*.Log)|*.Log"
        If SaveFileDialog.ShowDialog = DialogResult.OK Then

            txtEvent.SaveFile(SaveFileDialog.FileName, RichTextBoxStreamType.PlainText)

        End If

    End Sub

    ''' <summary>
    ''' A new PrintDocument is created on each click and shown in the modal preview dialog.
    ''' </summary>
    Private Sub mnuPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPrint.Click

        '=======================================================
        'Initialize printer
        '=======================================================
        Dim printDoc As New System.Drawing.Printing.PrintDocument
        PrintPreviewDialog.Document = printDoc
        PrintPreviewDialog.ShowDialog()

    End Sub
End Class
End Namespace
