' Stand-in for Devart's dotConnect for PostgreSQL, which no registry serves. It holds only the
' members that RalvaNia calls and hands the work to Npgsql. A reader takes its whole result when
' it is opened, so it does not hold the connection: the code opens readers inside readers on one
' shared connection and returns readers whose command is already disposed.
Imports Npgsql
Imports NpgsqlTypes

Namespace Devart.Data.PostgreSql

    Public Enum PgSqlType
        [Boolean]
        Bytea
        [Char]
        [Date]
        Int
        [Integer]
        Interval
        SmallInt
        Time
        TimeStamp
        VarChar
    End Enum

    Public Class PgSqlException
        Inherits DbException

        Private ReadOnly _SqlState As String

        Public Sub New(inner As PostgresException)
            MyBase.New(inner.Message, inner)
            _SqlState = inner.SqlState
        End Sub

        ''' <summary>PostgreSQL's SQLSTATE, such as 23505 for a unique violation.</summary>
        Public Shadows ReadOnly Property ErrorCode As String
            Get
                Return _SqlState
            End Get
        End Property
    End Class

    Public Class PgSqlConnection
        Inherits DbConnection

        Friend ReadOnly Inner As NpgsqlConnection

        Public Sub New()
            Inner = New NpgsqlConnection()
        End Sub

        Public Sub New(connectionString As String)
            Inner = New NpgsqlConnection(connectionString)
        End Sub

        Public Overrides Property ConnectionString As String
            Get
                Return Inner.ConnectionString
            End Get
            Set(value As String)
                Inner.ConnectionString = value
            End Set
        End Property

        Public Overrides ReadOnly Property Database As String
            Get
                Return Inner.Database
            End Get
        End Property

        Public Overrides ReadOnly Property DataSource As String
            Get
                Return Inner.DataSource
            End Get
        End Property

        Public Overrides ReadOnly Property ServerVersion As String
            Get
                Return Inner.ServerVersion
            End Get
        End Property

        Public Overrides ReadOnly Property State As ConnectionState
            Get
                Return Inner.State
            End Get
        End Property

        Public Overrides Sub ChangeDatabase(databaseName As String)
            Inner.ChangeDatabase(databaseName)
        End Sub

        Public Overrides Sub Open()
            Inner.Open()
        End Sub

        Public Overrides Sub Close()
            Inner.Close()
        End Sub

        Public Shadows Function BeginTransaction() As PgSqlTransaction
            Return New PgSqlTransaction(Inner.BeginTransaction())
        End Function

        ''' <summary>
        ''' The isolation level is ignored in this stub, so every transaction starts at Npgsql's
        ''' default level, whereas Devart's connection begins the transaction at the level asked
        ''' for.
        ''' </summary>
        Protected Overrides Function BeginDbTransaction(isolationLevel As IsolationLevel) As DbTransaction
            Return BeginTransaction()
        End Function

        Protected Overrides Function CreateDbCommand() As DbCommand
            Return Inner.CreateCommand()
        End Function

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then Inner.Dispose()
            MyBase.Dispose(disposing)
        End Sub
    End Class

    Public Class PgSqlTransaction
        Inherits DbTransaction

        Private ReadOnly Inner As NpgsqlTransaction

        Friend Sub New(inner As NpgsqlTransaction)
            Me.Inner = inner
        End Sub

        Public Overrides ReadOnly Property IsolationLevel As IsolationLevel
            Get
                Return Inner.IsolationLevel
            End Get
        End Property

        ''' <summary>
        ''' Gives Nothing in this stub, unlike Devart's transaction, whose Connection is the
        ''' connection that began it.
        ''' </summary>
        Protected Overrides ReadOnly Property DbConnection As DbConnection
            Get
                Return Nothing
            End Get
        End Property

        Public Overrides Sub Commit()
            Inner.Commit()
        End Sub

        Public Overrides Sub Rollback()
            Inner.Rollback()
        End Sub

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then Inner.Dispose()
            MyBase.Dispose(disposing)
        End Sub
    End Class

    Public Class PgSqlParameter
        Public Property ParameterName As String
        Public Property PgSqlType As PgSqlType?
        Public Property Size As Integer
        Public Property Value As Object

        ''' <summary>
        ''' Text goes as an untyped literal that the server reads as the column's type, as Devart
        ''' sends it; the other types are bound as declared. Nothing is NULL.
        ''' </summary>
        Friend Function ToNpgsql() As NpgsqlParameter
            Dim p As New NpgsqlParameter() With {.ParameterName = ParameterName.TrimStart(":"c, "@"c)}
            Dim v As Object = If(Value, DBNull.Value)
            Dim tipo As PgSqlType? = PgSqlType
            If Not tipo.HasValue AndAlso TypeOf v Is String Then tipo = PostgreSql.PgSqlType.VarChar
            If tipo.HasValue Then
                Select Case tipo.Value
                    Case PostgreSql.PgSqlType.VarChar, PostgreSql.PgSqlType.Char
                        p.NpgsqlDbType = NpgsqlDbType.Unknown
                        If Not IsDBNull(v) Then v = Convert.ToString(v)
                    Case PostgreSql.PgSqlType.Int, PostgreSql.PgSqlType.Integer
                        p.NpgsqlDbType = NpgsqlDbType.Integer
                    Case PostgreSql.PgSqlType.SmallInt
                        p.NpgsqlDbType = NpgsqlDbType.Smallint
                    Case PostgreSql.PgSqlType.Boolean
                        p.NpgsqlDbType = NpgsqlDbType.Boolean
                    Case PostgreSql.PgSqlType.Bytea
                        p.NpgsqlDbType = NpgsqlDbType.Bytea
                    Case PostgreSql.PgSqlType.Date
                        p.NpgsqlDbType = NpgsqlDbType.Date
                    Case PostgreSql.PgSqlType.TimeStamp
                        p.NpgsqlDbType = NpgsqlDbType.Timestamp
                    Case PostgreSql.PgSqlType.Time
                        p.NpgsqlDbType = NpgsqlDbType.Time
                        If TypeOf v Is DateTime Then v = CType(v, DateTime).TimeOfDay
                    Case PostgreSql.PgSqlType.Interval
                        p.NpgsqlDbType = NpgsqlDbType.Interval
                        If TypeOf v Is DateTime Then v = CType(v, DateTime).TimeOfDay
                End Select
            End If
            p.Value = v
            Return p
        End Function
    End Class

    Public Class PgSqlParameterCollection
        Inherits List(Of PgSqlParameter)

        Public Overloads Function Add(parameterName As String, type As PgSqlType) As PgSqlParameter
            Return Add(parameterName, type, 0)
        End Function

        Public Overloads Function Add(parameterName As String, type As PgSqlType, size As Integer) As PgSqlParameter
            Dim p As New PgSqlParameter With {.ParameterName = parameterName, .PgSqlType = type, .Size = size}
            MyBase.Add(p)
            Return p
        End Function

        Public Function AddWithValue(parameterName As String, value As Object) As PgSqlParameter
            Dim p As New PgSqlParameter With {.ParameterName = parameterName, .Value = value}
            MyBase.Add(p)
            Return p
        End Function
    End Class

    Public Class PgSqlCommand
        Implements IDisposable

        Public Property CommandText As String
        Public Property Connection As PgSqlConnection
        Public ReadOnly Property Parameters As New PgSqlParameterCollection

        Public Sub New(commandText As String, connection As PgSqlConnection)
            Me.CommandText = commandText
            Me.Connection = connection
        End Sub

        ''' <summary>Runs the command, turning a server error into PgSqlException.</summary>
        Private Function Run(Of T)(work As Func(Of NpgsqlCommand, T)) As T
            Using cmd As New NpgsqlCommand(CommandText, Connection.Inner)
                For Each p In Parameters
                    cmd.Parameters.Add(p.ToNpgsql())
                Next
                Try
                    Return work(cmd)
                Catch ex As PostgresException
                    Throw New PgSqlException(ex)
                End Try
            End Using
        End Function

        Public Function ExecuteNonQuery() As Integer
            Return Run(Function(cmd) cmd.ExecuteNonQuery())
        End Function

        Public Function ExecuteScalar() As Object
            Return Run(Function(cmd) cmd.ExecuteScalar())
        End Function

        Public Function ExecuteReader() As PgSqlDataReader
            Return Run(Function(cmd)
                           Using r = cmd.ExecuteReader()
                               Return New PgSqlDataReader(r)
                           End Using
                       End Function)
        End Function

        Public Function ExecuteNonQueryAsync() As Task(Of Integer)
            Return Task.FromResult(ExecuteNonQuery())
        End Function

        Public Function ExecuteScalarAsync() As Task(Of Object)
            Return Task.FromResult(ExecuteScalar())
        End Function

        Public Function ExecuteReaderAsync() As Task(Of PgSqlDataReader)
            Return Task.FromResult(ExecuteReader())
        End Function

        ''' <summary>
        ''' Empty in this stub, unlike Devart's command. Here Run creates and disposes its own
        ''' NpgsqlCommand on each call, so nothing is left to release.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    ''' <summary>Declared by the code's shared slots; nothing calls it.</summary>
    Public Class PgSqlDataAdapter
    End Class

    ''' <summary>A forward-only reader over the rows that were read when the command ran.</summary>
    Public Class PgSqlDataReader
        Inherits DbDataReader

        Private ReadOnly Names As String()
        Private ReadOnly Types As Type()
        Private ReadOnly Rows As New List(Of Object())
        Private Posicao As Integer = -1
        Private Fechado As Boolean
        Private ReadOnly Afetados As Integer

        Friend Sub New(r As DbDataReader)
            ReDim Names(r.FieldCount - 1)
            ReDim Types(r.FieldCount - 1)
            For i = 0 To r.FieldCount - 1
                Names(i) = r.GetName(i)
                Types(i) = r.GetFieldType(i)
            Next
            While r.Read()
                Dim valores(r.FieldCount - 1) As Object
                r.GetValues(valores)
                Rows.Add(valores)
            End While
            Afetados = r.RecordsAffected
        End Sub

        Private ReadOnly Property Atual As Object()
            Get
                Return Rows(Posicao)
            End Get
        End Property

        Public Overrides Function Read() As Boolean
            If Posicao < Rows.Count Then Posicao += 1
            Return Posicao < Rows.Count
        End Function

        ''' <summary>
        ''' Always False in this stub, so only the first result set of a command can be read.
        ''' Devart's reader moves on to the next result set of a multi-statement command.
        ''' </summary>
        Public Overrides Function NextResult() As Boolean
            Return False
        End Function

        ''' <summary>
        ''' Only sets a flag: Read and the getters keep working after Close. Devart's reader throws
        ''' when it is read after being closed.
        ''' </summary>
        Public Overrides Sub Close()
            Fechado = True
        End Sub

        Public Overrides ReadOnly Property IsClosed As Boolean
            Get
                Return Fechado
            End Get
        End Property

        Public Overrides ReadOnly Property FieldCount As Integer
            Get
                Return Names.Length
            End Get
        End Property

        Public Overrides ReadOnly Property HasRows As Boolean
            Get
                Return Rows.Count > 0
            End Get
        End Property

        Public Overrides ReadOnly Property RecordsAffected As Integer
            Get
                Return Afetados
            End Get
        End Property

        Public Overrides ReadOnly Property Depth As Integer
            Get
                Return 0
            End Get
        End Property

        Default Public Overloads Overrides ReadOnly Property Item(ordinal As Integer) As Object
            Get
                Return GetValue(ordinal)
            End Get
        End Property

        Default Public Overloads Overrides ReadOnly Property Item(name As String) As Object
            Get
                Return GetValue(GetOrdinal(name))
            End Get
        End Property

        Public Overrides Function GetOrdinal(name As String) As Integer
            Dim i = Array.FindIndex(Names, Function(n) String.Equals(n, name, StringComparison.OrdinalIgnoreCase))
            If i < 0 Then Throw New IndexOutOfRangeException(name)
            Return i
        End Function

        Public Overrides Function GetName(ordinal As Integer) As String
            Return Names(ordinal)
        End Function

        Public Overrides Function GetFieldType(ordinal As Integer) As Type
            Return Types(ordinal)
        End Function

        Public Overrides Function GetDataTypeName(ordinal As Integer) As String
            Return Types(ordinal).Name
        End Function

        Public Overrides Function GetValue(ordinal As Integer) As Object
            Return Atual(ordinal)
        End Function

        Public Overrides Function GetValues(values() As Object) As Integer
            Dim n = Math.Min(values.Length, Names.Length)
            Array.Copy(Atual, values, n)
            Return n
        End Function

        Public Overrides Function IsDBNull(ordinal As Integer) As Boolean
            Return TypeOf Atual(ordinal) Is DBNull
        End Function

        Public Overrides Function GetBoolean(ordinal As Integer) As Boolean
            Return CBool(Atual(ordinal))
        End Function

        Public Overrides Function GetByte(ordinal As Integer) As Byte
            Return CByte(Atual(ordinal))
        End Function

        Public Overrides Function GetBytes(ordinal As Integer, dataOffset As Long, buffer() As Byte, bufferOffset As Integer, length As Integer) As Long
            Return Copia(CType(Atual(ordinal), Byte()), dataOffset, buffer, bufferOffset, length)
        End Function

        Public Overrides Function GetChar(ordinal As Integer) As Char
            Return CChar(Atual(ordinal))
        End Function

        Public Overrides Function GetChars(ordinal As Integer, dataOffset As Long, buffer() As Char, bufferOffset As Integer, length As Integer) As Long
            Return Copia(CStr(Atual(ordinal)).ToCharArray(), dataOffset, buffer, bufferOffset, length)
        End Function

        ''' <summary>Copies up to length items from dataOffset into buffer; with no buffer, gives the whole length.</summary>
        Private Shared Function Copia(Of T)(dados As T(), dataOffset As Long, buffer As T(), bufferOffset As Integer, length As Integer) As Long
            If buffer Is Nothing Then Return dados.Length
            Dim n = CInt(Math.Min(length, dados.Length - dataOffset))
            Array.Copy(dados, dataOffset, buffer, bufferOffset, n)
            Return n
        End Function

        Public Overrides Function GetDateTime(ordinal As Integer) As Date
            Return CDate(Atual(ordinal))
        End Function

        Public Overrides Function GetDecimal(ordinal As Integer) As Decimal
            Return CDec(Atual(ordinal))
        End Function

        Public Overrides Function GetDouble(ordinal As Integer) As Double
            Return CDbl(Atual(ordinal))
        End Function

        Public Overrides Function GetFloat(ordinal As Integer) As Single
            Return CSng(Atual(ordinal))
        End Function

        Public Overrides Function GetGuid(ordinal As Integer) As Guid
            Return CType(Atual(ordinal), Guid)
        End Function

        Public Overrides Function GetInt16(ordinal As Integer) As Short
            Return CShort(Atual(ordinal))
        End Function

        Public Overrides Function GetInt32(ordinal As Integer) As Integer
            Return CInt(Atual(ordinal))
        End Function

        Public Overrides Function GetInt64(ordinal As Integer) As Long
            Return CLng(Atual(ordinal))
        End Function

        Public Overrides Function GetString(ordinal As Integer) As String
            Return CStr(Atual(ordinal))
        End Function

        ''' <summary>
        ''' Enumerates the raw Object() rows, unlike the usual enumerator of a DbDataReader, which
        ''' yields one data record per row.
        ''' </summary>
        Public Overrides Function GetEnumerator() As IEnumerator
            Return Rows.GetEnumerator()
        End Function
    End Class

End Namespace
