''' <summary>
''' Writes the submittal report that ShowSubmittal shows.
''' </summary>
Module Report

    ''' <summary>
    ''' Writes the project's name, submittal level, measures and the submittal address to sFile
    ''' as HTML.
    ''' </summary>
    Public Sub GenerateReport(ByVal sFile As String, ByVal iProjID As Short, ByVal iAppState As ApplicationState)
        Dim rs As ADODB.Recordset
        Dim sb As New System.Text.StringBuilder
        Dim sProgram As String
        Dim iMeas As Integer

        ' In calculator mode the heading is the fixed calculator project name, not the current
        ' program's name.
        If iAppState = ApplicationState.APP_CALC Then
            sProgram = CALC_PROJECT_NAME
        Else
            sProgram = CurrentProgramName()
        End If

        sb.Append("<html><body><h2>" & System.Net.WebUtility.HtmlEncode(sProgram) & "</h2>")
        sb.Append("<p>Project: " & System.Net.WebUtility.HtmlEncode(SafeCStr(FirstValue(WorkingDatabase, "SELECT Name FROM Project WHERE ID=?", iProjID))) & "<br>")
        sb.Append("Submittal level: " & SubmitLevelName(iSubmitLevel) & "</p>")

        ' Only measures linked to the project through ProjectMeasure are listed, in ascending ID
        ' order.
        rs = ExecuteParams(WorkingDatabase, "SELECT m.ID, m.Name, m.MeasureTypeID, m.SavedKWh FROM Measure m, ProjectMeasure pm " & _
                           "WHERE m.ID = pm.MeasureID AND pm.ProjectID=? ORDER BY m.ID", iProjID)
        sb.Append("<table><tr><th>Measure</th><th>Type</th><th>Annual kWh Saved</th><th>Incentive</th><th>Simple Payback (years)</th></tr>")
        Do While Not rs.EOF
            ' Each row's ID feeds two more queries, one for the incentive and one for the payback,
            ' so every measure costs extra database calls.
            iMeas = rs("ID").Value
            sb.Append("<tr><td>" & System.Net.WebUtility.HtmlEncode(SafeCStr(rs("Name").Value)) & "</td>")
            sb.Append("<td>" & MeasureTypeIDToStr(rs("MeasureTypeID").Value) & "</td>")
            ' Whole kWh with thousands separators, so 12345.6 shows as 12,346.
            sb.Append("<td>" & Format(SafeCDbl(rs("SavedKWh").Value), "#,##0") & "</td>")
            ' For example, 1500 shows as $1,500.00.
            sb.Append("<td>" & Format(getMeasureIncentive(iMeas), "$#,##0.00") & "</td>")
            sb.Append("<td>" & Format(CalculateSimplePayback(iMeas), "0.0") & "</td></tr>")
            rs.MoveNext()
        Loop
        rs.Close()
        sb.Append("</table><p>" & ProgramSubmittalAddress() & "</p></body></html>")

        ' WriteAllText creates the file or overwrites an existing one.
        System.IO.File.WriteAllText(sFile, sb.ToString)
    End Sub

End Module
