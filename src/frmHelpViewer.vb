''' <summary>
''' Shows a manual file in a browser, with the file's name in the caption.
''' </summary>
Public Class frmHelpViewer
    Inherits System.Windows.Forms.Form

    Private Shared m_vb6FormDefInstance As frmHelpViewer
    Private WebBrowser1 As New WebBrowser
    Private m_sFileName As String

    ''' <summary>
    ''' The form is shared and is made anew when none exists or the last one was disposed. A window
    ''' closed after Show is disposed, so the next call gives a fresh window.
    ''' </summary>
    Public Shared ReadOnly Property DefInstance() As frmHelpViewer
        Get
            If m_vb6FormDefInstance Is Nothing OrElse m_vb6FormDefInstance.IsDisposed Then
                m_vb6FormDefInstance = New frmHelpViewer
            End If
            DefInstance = m_vb6FormDefInstance
        End Get
    End Property

    Public Sub New()
        Me.ClientSize = New Size(800, 600)
        WebBrowser1.Dock = DockStyle.Fill
        Me.Controls.Add(WebBrowser1)
    End Sub

    ''' <summary>
    ''' The path last passed to LoadFile, or Nothing before any load.
    ''' </summary>
    Public ReadOnly Property FileName() As String
        Get
            FileName = m_sFileName
        End Get
    End Property

    Public Sub LoadFile(ByVal sFile As String)
        m_sFileName = sFile
        ' Backslashes become slashes so the caption is the last part of the path on any platform.
        ' For example, "docs\manual.htm" gives "manual.htm".
        Me.Text = System.IO.Path.GetFileName(sFile.Replace("\", "/"))
        WebBrowser1.Navigate(sFile)
    End Sub

End Class
