''' <summary>
''' Reads the program's settings from the appSettings of its .config file.
''' </summary>
Public Class AppConfig

    ''' <summary>
    ''' The setting converted to vType, or vDefault when the key is absent.
    ''' </summary>
    Public Function GetValue(ByVal sKey As String, ByVal vType As Type, ByVal vDefault As Object) As Object
        Dim sValue As String = System.Configuration.ConfigurationManager.AppSettings(sKey)
        If sValue Is Nothing Then
            GetValue = vDefault
        Else
            GetValue = Convert.ChangeType(sValue, vType)
        End If
    End Function

End Class

Public Class SpecialFolders

    Public Enum SpecialFolderEx
        CommonDocuments = Environment.SpecialFolder.CommonDocuments
    End Enum

    Public Shared Function GetFolderPath(ByVal folder As SpecialFolderEx) As String
        GetFolderPath = Environment.GetFolderPath(CType(folder, Environment.SpecialFolder))
    End Function

End Class
