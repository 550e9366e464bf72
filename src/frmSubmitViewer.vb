''' <summary>
''' Shows the HTML submittal report as plain text.
''' </summary>
Public Class frmSubmitViewer
    Inherits System.Windows.Forms.Form

    Private Shared m_vb6FormDefInstance As frmSubmitViewer
    Private txtReport As New TextBox
    Private cmdClose As New Button

    ''' <summary>
    ''' The form is shared and is rebuilt when none exists or the last one was disposed.
    ''' </summary>
    Public Shared ReadOnly Property DefInstance() As frmSubmitViewer
        Get
            If m_vb6FormDefInstance Is Nothing OrElse m_vb6FormDefInstance.IsDisposed Then
                m_vb6FormDefInstance = New frmSubmitViewer
            End If
            DefInstance = m_vb6FormDefInstance
        End Get
    End Property

    Public Sub New()
        Me.Text = "SPC2009"
        Me.ClientSize = New Size(700, 500)
        txtReport.Multiline = True
        txtReport.ReadOnly = True
        txtReport.ScrollBars = ScrollBars.Both
        txtReport.Dock = DockStyle.Fill
        cmdClose.Text = "Close"
        cmdClose.Dock = DockStyle.Bottom
        ' Esc triggers Close through CancelButton, and its DialogResult closes the form when it
        ' was shown with ShowDialog.
        cmdClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelButton = cmdClose
        Me.Controls.Add(txtReport)
        Me.Controls.Add(cmdClose)
    End Sub

    ''' <summary>
    ''' Tags are dropped; line and cell ends become line breaks and tabs, and entities are decoded.
    ''' </summary>
    Public Sub ShowFile(ByVal sFile As String)
        Dim s As String

        s = System.IO.File.ReadAllText(sFile)
        ' Whitespace, including the file's own line breaks, is collapsed first, so only the tags
        ' below produce breaks and tabs.
        s = System.Text.RegularExpressions.Regex.Replace(s, "\s+", " ")
        ' Each cell ends in a tab, so "<td>A</td> <td>B</td>" becomes "<td>A", a tab, "<td>B" and
        ' a tab.
        s = System.Text.RegularExpressions.Regex.Replace(s, "\s*</t[dh]>\s*", vbTab, System.Text.RegularExpressions.RegexOptions.IgnoreCase)
        s = System.Text.RegularExpressions.Regex.Replace(s, "\s*(<br\s*/?>|</(p|tr|h\d|div|li|table)>)\s*", vbCrLf, System.Text.RegularExpressions.RegexOptions.IgnoreCase)
        ' Any tag still left, such as an opening tag, is removed.
        s = System.Text.RegularExpressions.Regex.Replace(s, "<[^>]*>", "")
        ' Entities are decoded last, so text such as "&lt;b&gt;" is shown as written and is not
        ' removed as a tag.
        txtReport.Text = System.Net.WebUtility.HtmlDecode(s)
    End Sub

End Class
