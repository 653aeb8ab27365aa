' Stand-in for SQL Server CE's ADO.NET provider: factory, connection, command and reader over
' Mono.Data.Sqlite, so that LINQ to SQL's SQL Server CE mode runs on an SQLite file (see README).
Imports System.Data.Common
Imports Mono.Data.Sqlite

Namespace Global.System.Data.SqlServerCe

    Public NotInheritable Class SqlCeProviderFactory
        Inherits DbProviderFactory

        Public Shared ReadOnly Instance As New SqlCeProviderFactory

        Public Overrides Function CreateConnection() As DbConnection
            Return New SqlCeConnection
        End Function

        Public Overrides Function CreateCommand() As DbCommand
            Return New SqlCeCommand(New SqliteCommand)
        End Function

        ''' <summary>
        ''' Returns a SqliteParameter, where the real SQL Server CE factory returns a
        ''' SqlCeParameter; CreateDbParameter on the command does likewise.
        ''' </summary>
        Public Overrides Function CreateParameter() As DbParameter
            Return New SqliteParameter
        End Function
    End Class

    Public Class SqlCeConnection
        Inherits DbConnection

        Private ReadOnly _cn As New SqliteConnection
        Private _cs As String

        Public Sub New()
        End Sub

        Public Sub New(ByVal connectionString As String)
            Me.ConnectionString = connectionString
        End Sub

        ''' <summary>Keeps the full string (LINQ to SQL reads MultipleActiveResultSets from it).</summary>
        Public Overrides Property ConnectionString As String
            Get
                Return _cs
            End Get
            Set(ByVal value As String)
                _cs = value
                _cn.ConnectionString = value
            End Set
        End Property

        Public Overrides ReadOnly Property Database As String
            Get
                Return _cn.Database
            End Get
        End Property

        Public Overrides ReadOnly Property DataSource As String
            Get
                Return _cn.DataSource
            End Get
        End Property

        ''' <summary>
        ''' A fixed string, where the real connection reports the version of its SQL Server CE
        ''' engine.
        ''' </summary>
        Public Overrides ReadOnly Property ServerVersion As String
            Get
                Return "3.5"
            End Get
        End Property

        Public Overrides ReadOnly Property State As ConnectionState
            Get
                Return _cn.State
            End Get
        End Property

        ''' <summary>Opens the file and attaches it again as dbo, so that [dbo].[Table] resolves.</summary>
        Public Overrides Sub Open()
            _cn.Open()
            Using cmd As New SqliteCommand("ATTACH (SELECT file FROM pragma_database_list WHERE name = 'main') AS dbo", _cn)
                cmd.ExecuteNonQuery()
            End Using
        End Sub

        Public Overrides Sub Close()
            _cn.Close()
        End Sub

        Public Overrides Sub ChangeDatabase(ByVal databaseName As String)
            Throw New NotSupportedException
        End Sub

        ''' <summary>
        ''' The isolation level is ignored and SQLite's default transaction is begun, where the real
        ''' connection starts the transaction at the level asked for.
        ''' </summary>
        Protected Overrides Function BeginDbTransaction(ByVal isolationLevel As IsolationLevel) As DbTransaction
            Return _cn.BeginTransaction()
        End Function

        Protected Overrides Function CreateDbCommand() As DbCommand
            Return New SqlCeCommand(New SqliteCommand(_cn)) With {.Connection = Me}
        End Function

        Friend ReadOnly Property Inner As SqliteConnection
            Get
                Return _cn
            End Get
        End Property

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then _cn.Dispose()
            MyBase.Dispose(disposing)
        End Sub
    End Class

    Public Class SqlCeCommand
        Inherits DbCommand

        Private ReadOnly _cmd As SqliteCommand
        Private _cn As SqlCeConnection

        Public Sub New(ByVal cmd As SqliteCommand)
            _cmd = cmd
        End Sub

        Public Overrides Property CommandText As String
            Get
                Return _cmd.CommandText
            End Get
            Set(ByVal value As String)
                _cmd.CommandText = value
            End Set
        End Property

        Public Overrides Property CommandTimeout As Integer
            Get
                Return _cmd.CommandTimeout
            End Get
            Set(ByVal value As Integer)
                _cmd.CommandTimeout = value
            End Set
        End Property

        Public Overrides Property CommandType As CommandType
            Get
                Return _cmd.CommandType
            End Get
            Set(ByVal value As CommandType)
                _cmd.CommandType = value
            End Set
        End Property

        Public Overrides Property UpdatedRowSource As UpdateRowSource
            Get
                Return _cmd.UpdatedRowSource
            End Get
            Set(ByVal value As UpdateRowSource)
                _cmd.UpdatedRowSource = value
            End Set
        End Property

        Public Overrides Property DesignTimeVisible As Boolean

        Protected Overrides Property DbConnection As DbConnection
            Get
                Return _cn
            End Get
            Set(ByVal value As DbConnection)
                _cn = DirectCast(value, SqlCeConnection)
                _cmd.Connection = If(_cn Is Nothing, Nothing, _cn.Inner)
            End Set
        End Property

        Protected Overrides ReadOnly Property DbParameterCollection As DbParameterCollection
            Get
                Return _cmd.Parameters
            End Get
        End Property

        Protected Overrides Property DbTransaction As DbTransaction
            Get
                Return _cmd.Transaction
            End Get
            Set(ByVal value As DbTransaction)
                _cmd.Transaction = DirectCast(value, SqliteTransaction)
            End Set
        End Property

        Public Overrides Sub Cancel()
            _cmd.Cancel()
        End Sub

        Public Overrides Sub Prepare()
            _cmd.Prepare()
        End Sub

        Protected Overrides Function CreateDbParameter() As DbParameter
            Return _cmd.CreateParameter()
        End Function

        Protected Overrides Function ExecuteDbDataReader(ByVal behavior As CommandBehavior) As DbDataReader
            Return New SqlCeDataReader(_cmd.ExecuteReader(behavior))
        End Function

        Public Overrides Function ExecuteNonQuery() As Integer
            Return _cmd.ExecuteNonQuery()
        End Function

        Public Overrides Function ExecuteScalar() As Object
            Return _cmd.ExecuteScalar()
        End Function

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then _cmd.Dispose()
            MyBase.Dispose(disposing)
        End Sub
    End Class

    ''' <summary>LINQ to SQL compiles its row readers against this type.</summary>
    Public Class SqlCeDataReader
        Inherits DbDataReader

        Private ReadOnly _rd As SqliteDataReader

        Friend Sub New(ByVal rd As SqliteDataReader)
            _rd = rd
        End Sub

        Public Overrides ReadOnly Property Depth As Integer
            Get
                Return _rd.Depth
            End Get
        End Property

        Public Overrides ReadOnly Property FieldCount As Integer
            Get
                Return _rd.FieldCount
            End Get
        End Property

        Public Overrides ReadOnly Property HasRows As Boolean
            Get
                Return _rd.HasRows
            End Get
        End Property

        Public Overrides ReadOnly Property IsClosed As Boolean
            Get
                Return _rd.IsClosed
            End Get
        End Property

        Public Overrides ReadOnly Property RecordsAffected As Integer
            Get
                Return _rd.RecordsAffected
            End Get
        End Property

        Default Public Overrides ReadOnly Property Item(ByVal ordinal As Integer) As Object
            Get
                Return _rd(ordinal)
            End Get
        End Property

        Default Public Overrides ReadOnly Property Item(ByVal name As String) As Object
            Get
                Return _rd(name)
            End Get
        End Property

        Public Overrides Function GetBoolean(ByVal i As Integer) As Boolean
            Return _rd.GetBoolean(i)
        End Function

        Public Overrides Function GetByte(ByVal i As Integer) As Byte
            Return _rd.GetByte(i)
        End Function

        Public Overrides Function GetBytes(ByVal i As Integer, ByVal dataOffset As Long, ByVal buffer() As Byte, ByVal bufferOffset As Integer, ByVal length As Integer) As Long
            Return _rd.GetBytes(i, dataOffset, buffer, bufferOffset, length)
        End Function

        Public Overrides Function GetChar(ByVal i As Integer) As Char
            Return _rd.GetChar(i)
        End Function

        Public Overrides Function GetChars(ByVal i As Integer, ByVal dataOffset As Long, ByVal buffer() As Char, ByVal bufferOffset As Integer, ByVal length As Integer) As Long
            Return _rd.GetChars(i, dataOffset, buffer, bufferOffset, length)
        End Function

        Public Overrides Function GetDataTypeName(ByVal i As Integer) As String
            Return _rd.GetDataTypeName(i)
        End Function

        Public Overrides Function GetDateTime(ByVal i As Integer) As Date
            Return _rd.GetDateTime(i)
        End Function

        Public Overrides Function GetDecimal(ByVal i As Integer) As Decimal
            Return _rd.GetDecimal(i)
        End Function

        Public Overrides Function GetDouble(ByVal i As Integer) As Double
            Return _rd.GetDouble(i)
        End Function

        Public Overrides Function GetEnumerator() As IEnumerator
            Return DirectCast(_rd, IEnumerable).GetEnumerator()
        End Function

        Public Overrides Function GetFieldType(ByVal i As Integer) As Type
            Return _rd.GetFieldType(i)
        End Function

        Public Overrides Function GetFloat(ByVal i As Integer) As Single
            Return _rd.GetFloat(i)
        End Function

        Public Overrides Function GetGuid(ByVal i As Integer) As Guid
            Return _rd.GetGuid(i)
        End Function

        Public Overrides Function GetInt16(ByVal i As Integer) As Short
            Return _rd.GetInt16(i)
        End Function

        Public Overrides Function GetInt32(ByVal i As Integer) As Integer
            Return _rd.GetInt32(i)
        End Function

        Public Overrides Function GetInt64(ByVal i As Integer) As Long
            Return _rd.GetInt64(i)
        End Function

        Public Overrides Function GetName(ByVal i As Integer) As String
            Return _rd.GetName(i)
        End Function

        Public Overrides Function GetOrdinal(ByVal name As String) As Integer
            Return _rd.GetOrdinal(name)
        End Function

        Public Overrides Function GetString(ByVal i As Integer) As String
            Return _rd.GetString(i)
        End Function

        Public Overrides Function GetValue(ByVal i As Integer) As Object
            Return _rd.GetValue(i)
        End Function

        Public Overrides Function GetValues(ByVal values() As Object) As Integer
            Return _rd.GetValues(values)
        End Function

        Public Overrides Function IsDBNull(ByVal i As Integer) As Boolean
            Return _rd.IsDBNull(i)
        End Function

        Public Overrides Function NextResult() As Boolean
            Return _rd.NextResult()
        End Function

        Public Overrides Function Read() As Boolean
            Return _rd.Read()
        End Function

        Public Overrides Sub Close()
            _rd.Close()
        End Sub

        Public Overrides Function GetSchemaTable() As DataTable
            Return _rd.GetSchemaTable()
        End Function
    End Class

End Namespace
