''' <summary>
''' Brings a database's structure level with the blank database.
''' </summary>
Module ADOXWrapper

    ''' <summary>
    ''' Adds every table and column that BlankConn has and DestConn lacks, with their types.
    ''' </summary>
    Public Sub UpdateTables(ByVal DestConn As ADODB.Connection, ByVal BlankConn As ADODB.Connection)
        ' Table names and "table.column" pairs already in DestConn go in as lower case, so the
        ' checks below match names in any letter case.
        Dim have As New Hashtable
        Dim rs As ADODB.Recordset
        Dim sTable As String
        Dim sColumn As String

        rs = DestConn.OpenSchema(ADODB.SchemaEnum.adSchemaColumns)
        Do While Not rs.EOF
            have(LCase(rs("TABLE_NAME").Value)) = True
            have(LCase(rs("TABLE_NAME").Value & "." & rs("COLUMN_NAME").Value)) = True
            rs.MoveNext()
        Loop
        rs.Close()

        ' For example, if the blank has Project with columns ID and Name and DestConn has no
        ' Project, ID creates the table and Name is then added by ALTER TABLE.
        rs = BlankConn.OpenSchema(ADODB.SchemaEnum.adSchemaColumns)
        Do While Not rs.EOF
            sTable = rs("TABLE_NAME").Value
            sColumn = rs("COLUMN_NAME").Value & " " & SQLType(rs("DATA_TYPE").Value)
            If Not have.Contains(LCase(sTable)) Then
                DestConn.Execute("CREATE TABLE " & sTable & " (" & sColumn & ")")
                ' Only the table is marked here. Each column comes once from the schema, so the
                ' table's later columns take the ALTER branch.
                have(LCase(sTable)) = True
            ElseIf Not have.Contains(LCase(sTable & "." & rs("COLUMN_NAME").Value)) Then
                DestConn.Execute("ALTER TABLE " & sTable & " ADD COLUMN " & sColumn)
            End If
            rs.MoveNext()
        Loop
        rs.Close()
    End Sub

    ''' <summary>
    ''' ADO type numbers 3, 5, 11 and 7 get those SQL names; any other number gives TEXT.
    ''' </summary>
    Private Function SQLType(ByVal iADOType As Integer) As String
        Select Case iADOType
            Case 3
                SQLType = "INTEGER"
            Case 5
                SQLType = "REAL"
            Case 11
                SQLType = "BOOLEAN"
            Case 7
                SQLType = "DATETIME"
            Case Else
                SQLType = "TEXT"
        End Select
    End Function

End Module
