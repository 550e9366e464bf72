''' <summary>
''' Database helpers over the ADODB connections. Values go in as "?" parameters; the criteria
''' that callers pass are SQL fragments used as they are.
''' </summary>
Module DBUtils

    Public Function ExecuteParams(ByVal conn As ADODB.Connection, ByVal sSQL As String, ByVal ParamArray values() As Object) As ADODB.Recordset
        Dim cmd As New ADODB.Command
        cmd.ActiveConnection = conn
        cmd.CommandText = sSQL
        ExecuteParams = cmd.Execute(, values)
    End Function

    ''' <summary>
    ''' The first column of the first row, or Nothing when no row comes back.
    ''' </summary>
    Public Function FirstValue(ByVal conn As ADODB.Connection, ByVal sSQL As String, ByVal ParamArray values() As Object) As Object
        Dim rs As ADODB.Recordset = ExecuteParams(conn, sSQL, values)
        FirstValue = Nothing
        If Not rs.EOF Then FirstValue = rs.Fields(0).Value
        rs.Close()
    End Function

    ''' <summary>
    ''' The field of the first row matching sCrit, or vDefault when no row matches or it is Null.
    ''' </summary>
    Private Function LookupField(ByVal sField As String, ByVal sTable As String, ByVal sCrit As String, ByVal vDefault As Object, ByVal conn As ADODB.Connection) As Object
        LookupField = FirstValue(If(conn, WorkingDatabase), "SELECT " & sField & " FROM " & sTable & " WHERE " & sCrit)
        If LookupField Is Nothing OrElse IsDBNull(LookupField) Then LookupField = vDefault
    End Function

    Public Function LookupStringField(ByVal sField As String, ByVal sTable As String, ByVal sCrit As String, Optional ByVal sDefault As String = "", Optional ByVal conn As ADODB.Connection = Nothing) As String
        LookupStringField = CStr(LookupField(sField, sTable, sCrit, sDefault, conn))
    End Function

    Public Function LookupIntegerField(ByVal sField As String, ByVal sTable As String, ByVal sCrit As String, Optional ByVal iDefault As Integer = 0, Optional ByVal conn As ADODB.Connection = Nothing) As Integer
        LookupIntegerField = CInt(LookupField(sField, sTable, sCrit, iDefault, conn))
    End Function

    Public Function LookupFloatField(ByVal sField As String, ByVal sTable As String, ByVal sCrit As String, Optional ByVal fDefault As Double = 0, Optional ByVal conn As ADODB.Connection = Nothing) As Double
        LookupFloatField = CDbl(LookupField(sField, sTable, sCrit, fDefault, conn))
    End Function

    Public Sub SetStringField(ByVal sField As String, ByVal sTable As String, ByVal sCrit As String, ByVal sValue As String, ByVal conn As ADODB.Connection)
        ExecuteParams(conn, "UPDATE " & sTable & " SET " & sField & "=? WHERE " & sCrit, sValue)
    End Sub

    ''' <summary>
    ''' The recordset holds all its rows, so counting does not move it off the first row.
    ''' </summary>
    Public Function CountRecords(ByVal rs As ADODB.Recordset) As Integer
        CountRecords = rs.RecordCount
    End Function

    ''' <summary>
    ''' Copies the row of sTable whose sKeyField is iID from SrcConn to DestConn. A row already in
    ''' DestConn with that key is kept unless bReplace is set. iNewID, when not 0, is the copy's
    ''' key; sExtraCrit, when not empty, further narrows the source row. Errors are shown in a
    ''' message when bShowErrors is set, and raised otherwise.
    ''' </summary>
    Public Sub ImpCopyTable(ByVal sTable As String, ByVal iID As Integer, ByVal SrcConn As ADODB.Connection, ByVal DestConn As ADODB.Connection, _
                            ByVal iNewID As Integer, ByVal bReplace As Boolean, ByVal sExtraCrit As String, ByVal sKeyField As String, ByVal bShowErrors As Boolean)
        Dim i As Integer
        Dim sCols As String = ""
        Dim sMarks As String = ""
        Try
            Dim rs As ADODB.Recordset = ExecuteParams(SrcConn, "SELECT * FROM " & sTable & " WHERE " & sKeyField & "=?" & IIf(sExtraCrit = "", "", " AND " & sExtraCrit), iID)
            If iNewID <> 0 Then iID = iNewID
            If rs.EOF Then Exit Sub
            If CInt(FirstValue(DestConn, "SELECT COUNT(*) FROM " & sTable & " WHERE " & sKeyField & "=?", iID)) > 0 Then
                If Not bReplace Then Exit Sub
                ExecuteParams(DestConn, "DELETE FROM " & sTable & " WHERE " & sKeyField & "=?", iID)
            End If
            Dim values(rs.Fields.Count - 1) As Object
            For i = 0 To rs.Fields.Count - 1
                sCols &= "," & rs.Fields(i).Name
                sMarks &= ",?"
                values(i) = IIf(StrComp(rs.Fields(i).Name, sKeyField, CompareMethod.Text) = 0, iID, rs.Fields(i).Value)
            Next
            ExecuteParams(DestConn, "INSERT INTO " & sTable & " (" & Mid(sCols, 2) & ") VALUES (" & Mid(sMarks, 2) & ")", values)
        Catch ex As Exception When bShowErrors
            MsgBox("Could not copy " & sTable & " " & iID & ": " & ex.Message, MsgBoxStyle.Exclamation, "SPC2009")
        End Try
    End Sub

    ''' <summary>
    ''' The energy calculator's project, made in a new spc2009.mdb.
    ''' </summary>
    Public Sub CreateESCProject()
        ExecuteParams(FinalDatabase, "INSERT INTO Project (ID, Name) VALUES (?, ?)", CALC_PROJECT_ID, CALC_PROJECT_NAME)
    End Sub

End Module
