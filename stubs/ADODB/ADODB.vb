' Stand-in for ADO (ADODB) with the Jet engine: Jet SQL runs on SQLite files through Mono.Data.Sqlite.

Namespace ADODB

    Public Enum ObjectStateEnum
        adStateClosed = 0
        adStateOpen = 1
    End Enum

    Public Enum SchemaEnum
        adSchemaColumns = 4
    End Enum

    Public Class Connection
        Private db As SqliteConnection

        Public ReadOnly Property State As ObjectStateEnum
            Get
                Return If(db Is Nothing, ObjectStateEnum.adStateClosed, ObjectStateEnum.adStateOpen)
            End Get
        End Property

        ''' <summary>
        ''' The file name is matched in any letter case. "Share Deny" in the Mode holds the file
        ''' exclusively until Close; an Open of a file so held fails at once.
        ''' </summary>
        Public Sub Open(ByVal ConnectionString As String)
            Dim sPath As String = Regex.Match(ConnectionString, "Data Source=([^;]*)", RegexOptions.IgnoreCase).Groups(1).Value.Replace("\", "/")
            Dim sDir As String = Path.GetDirectoryName(sPath)
            If sDir = "" Then sDir = "."
            Dim sFile As String = Array.Find(Directory.GetFiles(sDir), Function(f) String.Equals(Path.GetFileName(f), Path.GetFileName(sPath), StringComparison.OrdinalIgnoreCase))
            If sFile Is Nothing Then Throw New FileNotFoundException("Could not find file '" & sPath & "'.")
            Dim sSQL As String = "SELECT count(*) FROM sqlite_master"
            If InStr(ConnectionString, "Share Deny", CompareMethod.Text) > 0 Then sSQL = "PRAGMA locking_mode=EXCLUSIVE; BEGIN EXCLUSIVE; COMMIT; " & sSQL
            Dim conn As New SqliteConnection("Data Source=" & sFile & ";Default Timeout=0")
            Try
                conn.Open()
                Using cmd As SqliteCommand = conn.CreateCommand()
                    cmd.CommandText = sSQL
                    cmd.ExecuteNonQuery()
                End Using
            Catch
                conn.Dispose()
                Throw
            End Try
            db = conn
        End Sub

        Public Sub Close()
            db.Dispose()
            db = Nothing
        End Sub

        Public Function Execute(ByVal CommandText As String) As Recordset
            Return Run(CommandText, Nothing)
        End Function

        ''' <summary>The columns of every table, in order, with their ADO data type numbers.</summary>
        Public Function OpenSchema(ByVal Schema As SchemaEnum) As Recordset
            Return Run("SELECT m.name AS TABLE_NAME, p.name AS COLUMN_NAME, CASE upper(p.type) WHEN 'INTEGER' THEN 3 WHEN 'REAL' THEN 5 " & _
                "WHEN 'BOOLEAN' THEN 11 WHEN 'DATETIME' THEN 7 ELSE 202 END AS DATA_TYPE " & _
                "FROM sqlite_master m, pragma_table_info(m.name) p WHERE m.type='table' AND m.name NOT LIKE 'sqlite%' ORDER BY m.name, p.cid", Nothing)
        End Function

        ''' <summary>
        ''' Runs Jet SQL with values for its "?" marks in order. A query gives its rows; any other
        ''' statement gives a closed Recordset.
        ''' </summary>
        Friend Function Run(ByVal sSQL As String, ByVal values As Object()) As Recordset
            Using cmd As SqliteCommand = db.CreateCommand()
                cmd.CommandText = Regex.Replace(sSQL, "^\s*DELETE\s+\*\s+FROM", "DELETE FROM", RegexOptions.IgnoreCase)
                If values IsNot Nothing Then
                    For Each v As Object In values
                        cmd.Parameters.Add(New SqliteParameter With {.Value = v})
                    Next
                End If
                Run = New Recordset
                Using r As SqliteDataReader = cmd.ExecuteReader()
                    If r.FieldCount > 0 Then Run.Load(r)
                End Using
            End Using
        End Function
    End Class

    Public Class Command
        Public Property ActiveConnection As Connection
        Public Property CommandText As String

        Public Function Execute(Optional ByRef RecordsAffected As Object = Nothing, Optional ByRef Parameters As Object = Nothing, Optional ByVal Options As Integer = -1) As Recordset
            Return ActiveConnection.Run(CommandText, Parameters)
        End Function
    End Class

    ''' <summary>
    ''' Holds all rows in memory; Fields reads the current row.
    ''' </summary>
    Public Class Recordset
        Friend Names As String()
        Friend Rows As New List(Of Field())
        Friend Pos As Integer
        Private bOpen As Boolean

        Friend Sub Load(ByVal r As SqliteDataReader)
            ReDim Names(r.FieldCount - 1)
            For i As Integer = 0 To r.FieldCount - 1
                Names(i) = r.GetName(i)
            Next
            While r.Read()
                Dim row(r.FieldCount - 1) As Field
                For i As Integer = 0 To r.FieldCount - 1
                    ' REAL columns come as Single from Mono.Data.Sqlite; read them as Double.
                    row(i) = New Field(Names(i), If(r.GetFieldType(i) Is GetType(Single) And Not r.IsDBNull(i), r.GetDouble(i), r.GetValue(i)))
                Next
                Rows.Add(row)
            End While
            bOpen = True
        End Sub

        Public ReadOnly Property State As ObjectStateEnum
            Get
                Return If(bOpen, ObjectStateEnum.adStateOpen, ObjectStateEnum.adStateClosed)
            End Get
        End Property

        Public ReadOnly Property EOF As Boolean
            Get
                Return Pos >= Rows.Count
            End Get
        End Property

        Public ReadOnly Property RecordCount As Integer
            Get
                Return Rows.Count
            End Get
        End Property

        Public ReadOnly Property Fields As Fields
            Get
                Return New Fields(Me)
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Object) As Field
            Get
                Return Fields(index)
            End Get
        End Property

        Public Sub MoveNext()
            Pos += 1
        End Sub

        Public Sub Close()
            bOpen = False
        End Sub
    End Class

    Public Class Fields
        Private rs As Recordset

        Friend Sub New(ByVal owner As Recordset)
            rs = owner
        End Sub

        ''' <summary>
        ''' By name in any letter case, or by position from 0.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal index As Object) As Field
            Get
                If TypeOf index Is String Then index = Array.FindIndex(rs.Names, Function(n) String.Equals(n, CStr(index), StringComparison.OrdinalIgnoreCase))
                Return rs.Rows(rs.Pos)(index)
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return rs.Names.Length
            End Get
        End Property
    End Class

    Public Class Field
        Public ReadOnly Property Name As String
        ''' <summary>DBNull.Value for a Null; setting it changes the row in memory only.</summary>
        Public Property Value As Object

        Friend Sub New(ByVal sName As String, ByVal oValue As Object)
            Name = sName
            Value = oValue
        End Sub
    End Class

End Namespace
