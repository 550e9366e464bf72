' Stand-in for the VB6 compatibility library (Microsoft.VisualBasic.Compatibility.VB6): only the members the program calls.

Namespace Microsoft.VisualBasic.Compatibility.VB6

    Public Module Support

        ''' <summary>The folder of the running program, without a trailing separator.</summary>
        Public Function GetPath() As String
            Return AppDomain.CurrentDomain.BaseDirectory.TrimEnd(IO.Path.DirectorySeparatorChar)
        End Function

        Public Function CopyArray(ByVal arr As Array) As Array
            Return If(arr Is Nothing, Nothing, arr.Clone())
        End Function

        Public Function Format(ByVal Expression As Object, Optional ByVal Style As String = "") As String
            Return Strings.Format(Expression, Style)
        End Function

        Public Function GetItemString(ByVal ctl As ComboBox, ByVal index As Integer) As String
            Return ctl.GetItemText(ctl.Items(index))
        End Function

    End Module

    ''' <summary>A form's control array derives from this; it holds the controls by their index.</summary>
    Public Class BaseControlArray
        Private controls As New SortedList(Of Short, Control)

        Public Sub SetIndex(ByVal ctl As Control, ByVal index As Short)
            controls(index) = ctl
        End Sub

        Default Public ReadOnly Property Item(ByVal index As Short) As Control
            Get
                Return controls(index)
            End Get
        End Property

        Public Function LBound() As Short
            Return controls.Keys(0)
        End Function

        Public Function UBound() As Short
            Return controls.Keys(controls.Count - 1)
        End Function
    End Class

End Namespace
