''' <summary>
''' A prompt with two options, and OK, Cancel and Help buttons.
''' </summary>
Public Class frmOptionInput
    Inherits System.Windows.Forms.Form

    Friend lblPrompt As New Label
    Friend optOption1 As New RadioButton
    Friend optOption2 As New RadioButton
    Friend cmdOK As New Button
    Friend cmdCancel As New Button
    ''' <summary>
    ''' Only Help needs a Click handler; OK and Cancel close the modal dialog through their
    ''' DialogResult.
    ''' </summary>
    Friend WithEvents cmdHelp As New Button
    Friend sHelpRef As String

    Public Sub New()
        Me.Text = "SPC2009"
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        ' Manual placement keeps the position that PositionForm sets before the dialog is shown.
        Me.StartPosition = FormStartPosition.Manual
        Me.ClientSize = New Size(384, 148)
        lblPrompt.SetBounds(12, 12, 360, 40)
        optOption1.SetBounds(24, 56, 348, 20)
        optOption2.SetBounds(24, 80, 348, 20)
        cmdOK.SetBounds(112, 112, 75, 25)
        cmdCancel.SetBounds(196, 112, 75, 25)
        cmdHelp.SetBounds(280, 112, 75, 25)
        cmdOK.Text = "OK"
        cmdCancel.Text = "Cancel"
        cmdHelp.Text = "Help"
        ' A button with a DialogResult sets the form's result and closes the modal dialog.
        ' AcceptButton and CancelButton tie these buttons to Enter and Esc.
        cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK
        cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.AcceptButton = cmdOK
        Me.CancelButton = cmdCancel
        Me.Controls.AddRange(New Control() {lblPrompt, optOption1, optOption2, cmdOK, cmdCancel, cmdHelp})
    End Sub

    ''' <summary>
    ''' The manual opens with the dialog as its owner, and the dialog stays open.
    ''' </summary>
    Private Sub cmdHelp_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdHelp.Click
        getManualSection(sHelpRef, Me)
    End Sub

End Class

Module OptionInput

    ''' <summary>
    ''' Shows the prompt; bOpt1IsSel comes back set to whether option 1 is chosen, and iResult
    ''' (also returned) to MsgBoxResult.Ok or MsgBoxResult.Cancel.
    ''' </summary>
    Public Function getOptionInput(ByVal sPrompt As String, ByVal sOpt1 As String, ByVal sOpt2 As String, ByRef bOpt1IsSel As Boolean, ByRef frmOwner As System.Windows.Forms.Form, ByRef sHelpRef As String, ByRef iResult As Short) As Short
        ' A new dialog is made on each call and disposed at the end, because a form shown with
        ' ShowDialog is not disposed when it closes.
        Dim dlg As New frmOptionInput

        dlg.lblPrompt.Text = sPrompt
        dlg.optOption1.Text = sOpt1
        dlg.optOption2.Text = sOpt2
        ' Setting both radio buttons makes exactly one of them start checked, whatever bOpt1IsSel
        ' is.
        dlg.optOption1.Checked = bOpt1IsSel
        dlg.optOption2.Checked = Not bOpt1IsSel
        dlg.sHelpRef = sHelpRef
        PositionForm(dlg, True)

        ' Any close other than OK, including the title-bar close box, counts as Cancel.
        If dlg.ShowDialog(frmOwner) = System.Windows.Forms.DialogResult.OK Then
            iResult = MsgBoxResult.Ok
        Else
            iResult = MsgBoxResult.Cancel
        End If
        ' The choice is written back even on Cancel, and it is read before Dispose.
        bOpt1IsSel = dlg.optOption1.Checked
        dlg.Dispose()
        getOptionInput = iResult
    End Function

End Module
