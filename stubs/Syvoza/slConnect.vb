' Stand-in for the host program's Syvoza.slConnect library (see README).
Imports Mono.Data.Sqlite

Namespace slConnect

    Public Module defs
        Public gDBConfigMgr As New cDBConfigMgr
    End Module

    ''' <summary>The program's database: Detail.sdf, an SQLite file, in the program's folder.</summary>
    Public Class cDBConfigMgr
        Public ReadOnly Property cxString As String
            Get
                Return "Data Source=" & Path.Combine(Application.StartupPath, "Detail.sdf") & ";MultipleActiveResultSets=True"
            End Get
        End Property
    End Class

    ''' <summary>Parameterised queries (@p0, @p1, ...) on the program's database.</summary>
    Friend Module Db
        Friend Function Rows(ByVal sql As String, ByVal ParamArray args() As Object) As List(Of Object())
            Dim list As New List(Of Object())
            Using cn As New SqliteConnection(gDBConfigMgr.cxString), cmd As New SqliteCommand(sql, cn)
                cn.Open()
                For i = 0 To args.Length - 1
                    cmd.Parameters.AddWithValue("@p" & i, args(i))
                Next
                Using rd = cmd.ExecuteReader()
                    While rd.Read()
                        Dim row(rd.FieldCount - 1) As Object
                        rd.GetValues(row)
                        list.Add(row)
                    End While
                End Using
            End Using
            Return list
        End Function
    End Module

End Namespace
