''' <summary>
''' The main window. It places itself from the saved placement and records its placement on
''' closing, for SaveGlobalVars.
''' </summary>
Public Class frmStartScreen
    Inherits System.Windows.Forms.Form

    Private Shared m_vb6FormDefInstance As frmStartScreen
    Public SaveFileDialog1 As New SaveFileDialog

    Public Shared ReadOnly Property DefInstance() As frmStartScreen
        Get
            If m_vb6FormDefInstance Is Nothing OrElse m_vb6FormDefInstance.IsDisposed Then
                m_vb6FormDefInstance = New frmStartScreen
            End If
            DefInstance = m_vb6FormDefInstance
        End Get
    End Property

    Public Sub New()
        Text = DEFAULT_FORM_CAPTION
    End Sub

    Private Sub frmStartScreen_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        PositionForm(Me, False)
    End Sub

    Private Sub frmStartScreen_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles MyBase.FormClosing
        SavePosition(Me, False)
    End Sub

End Class
