<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Puts fresh copies of the built databases in place and starts the program's globals on them,
''' and answers the dialogs that the code under test opens.
''' </summary>
Public Module TestSupport

    Public ReadOnly Property DBDir() As String
        Get
            Return Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Docs", "DB")
        End Get
    End Property

    Public Sub CloseDatabases()
        For Each conn As ADODB.Connection In New ADODB.Connection() {Working2009, Final2009}
            If conn IsNot Nothing AndAlso conn.State = ADODB.ObjectStateEnum.adStateOpen Then conn.Close()
        Next
    End Sub

    ''' <summary>
    ''' A first run: blank and working databases copied fresh, no spc2009.mdb, then InitGlobalVars.
    ''' </summary>
    Public Sub FreshStart()
        CloseDatabases()
        Directory.CreateDirectory(DBDir)
        For Each sName As String In New String() {"blank2009.mdb", "working2009.mdb"}
            File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Pristine", sName), Path.Combine(DBDir, sName), True)
        Next
        File.Delete(Path.Combine(DBDir, "spc2009.mdb"))
        InitGlobalVars()
    End Sub

    ''' <summary>
    ''' Once a shown form matches, answer is called with it, from a timer on this thread, so it also
    ''' reaches a modal dialog that the code under test opens.
    ''' </summary>
    Public Sub WhenShown(ByVal match As Func(Of Form, Boolean), ByVal answer As Action(Of Form))
        Dim timer As New Timer With {.Interval = 100}
        AddHandler timer.Tick, Sub()
                                   For Each f As Form In Application.OpenForms.Cast(Of Form).ToArray
                                       If f.Visible AndAlso match(f) Then
                                           timer.Stop()
                                           answer(f)
                                           Exit For
                                       End If
                                   Next
                               End Sub
        timer.Start()
    End Sub

    ''' <summary>
    ''' Clicks the button captioned sButton on the next dialog that opens on this thread, and
    ''' returns the text that the dialog showed.
    ''' </summary>
    Public Function AnswerNextDialog(ByVal sButton As String) As Func(Of String)
        Dim sShown As String = Nothing
        WhenShown(Function(f) FindButton(f, sButton) IsNot Nothing,
                  Sub(f)
                      sShown = AllText(f)
                      FindButton(f, sButton).PerformClick()
                  End Sub)
        Return Function() sShown
    End Function

    Private Function FindButton(ByVal parent As Control, ByVal sText As String) As Button
        For Each c As Control In parent.Controls
            If TypeOf c Is Button AndAlso c.Text.Replace("&", "") = sText Then Return c
            Dim b As Button = FindButton(c, sText)
            If b IsNot Nothing Then Return b
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' The texts of the form and its controls; Mono's message box keeps its message in a field.
    ''' </summary>
    Private Function AllText(ByVal parent As Control) As String
        Dim s As String = parent.Text
        For Each fi As Reflection.FieldInfo In parent.GetType.GetFields(Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
            If fi.FieldType Is GetType(String) Then s &= vbLf & CStr(fi.GetValue(parent))
        Next
        For Each c As Control In parent.Controls
            s &= vbLf & AllText(c)
        Next
        Return s
    End Function

End Module
