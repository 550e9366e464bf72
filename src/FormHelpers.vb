''' <summary>
''' Finds controls and control arrays on forms by name, and returns to the main window.
''' </summary>
Module FormHelpers

    Public Sub GotoMainPage(ByVal Frm As System.Windows.Forms.Form)
        If TypeOf Frm Is frmStartScreen Then Exit Sub
        Frm.Hide()
        frmStartScreen.DefInstance.Show()
    End Sub

    ''' <summary>
    ''' Searches the whole form, inside containers too. An unknown name gives Nothing.
    ''' </summary>
    Public Function GetControlByName(ByRef Frm As System.Windows.Forms.Form, ByRef sName As String) As Control
        Dim found() As Control = Frm.Controls.Find(sName, True)
        GetControlByName = If(found.Length > 0, found(0), Nothing)
    End Function

    Public Sub SetLabelCaption(ByRef Frm As System.Windows.Forms.Form, ByRef sName As String, ByRef sText As String)
        GetControlByName(Frm, sName).Text = sText
    End Sub

    ''' <summary>
    ''' The form's public property of that name, as IsControlArray finds it.
    ''' </summary>
    Public Function GetControlArrayByName(ByRef Frm As System.Windows.Forms.Form, ByRef sName As String) As Microsoft.VisualBasic.Compatibility.VB6.BaseControlArray
        GetControlArrayByName = Frm.GetType.GetProperty(sName).GetValue(Frm, Nothing)
    End Function

    Public Function GetControlFromArray(ByRef ctrlArr As Microsoft.VisualBasic.Compatibility.VB6.BaseControlArray, ByVal index As Integer) As Control
        GetControlFromArray = ctrlArr(index)
    End Function

    ''' <summary>
    ''' For example, "Fixture # quantity" and 2 give "Fixture 2 quantity".
    ''' </summary>
    Public Function ReplaceMultiIndex(ByVal sDescription As String, ByVal index As Integer) As String
        ReplaceMultiIndex = Replace(sDescription, "#", CStr(index))
    End Function

End Module
