'************************************************************************
'* スタンドイン  : Oracle.DataAccess.Client (Oracle のクライアントと     *
'*                 サーバーの代わり)                                      *
'* 概      要    : clsTRTZ とその呼び出し元が使うメンバーだけを持ち、     *
'*                 NuGet の MySqlConnector で MariaDB (sql_mode ORACLE)   *
'*                 に処理を渡す。本物の Oracle クライアントではない。      *
'************************************************************************

'接続
Public Class OracleConnection

    Friend mcnnMySql As New MySqlConnection

    ''' <summary>
    ''' Oracle のクライアントと同じく、コマンドは Transaction プロパティに関係なく
    ''' 接続中のトランザクションで実行する (IgnoreCommandTransaction)。
    ''' </summary>
    Public Property ConnectionString As String
        Get
            ' Reading this back gives the string rebuilt by MySqlConnectionStringBuilder, with the
            ' added option, not the text as it was set, which is what the Oracle client returns.
            Return mcnnMySql.ConnectionString
        End Get
        Set(ByVal value As String)
            Dim objBuilder As New MySqlConnectionStringBuilder(value)
            objBuilder.IgnoreCommandTransaction = True
            mcnnMySql.ConnectionString = objBuilder.ConnectionString
        End Set
    End Property

    ''' <summary>
    ''' NVL・ROWNUM・シーケンス・DUAL を Oracle のとおり動かし、列に入らない値は
    ''' Oracle と同じくエラーにする。
    ''' </summary>
    Public Sub Open()
        mcnnMySql.Open()
        Using cmdMode As New MySqlCommand("SET SESSION sql_mode = 'ORACLE,STRICT_ALL_TABLES'", mcnnMySql)
            cmdMode.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' There is no Dispose here; the Oracle client's OracleConnection is a DbConnection and can sit
    ''' in a Using block, this class cannot.
    ''' </summary>
    Public Sub Close()
        mcnnMySql.Close()
    End Sub

    Public Function BeginTransaction() As OracleTransaction
        Return New OracleTransaction(mcnnMySql.BeginTransaction())
    End Function

End Class

'トランザクション
Public Class OracleTransaction

    Private mtrnMySql As MySqlTransaction

    Friend Sub New(ByVal trnMySql As MySqlTransaction)
        mtrnMySql = trnMySql
    End Sub

    Public Sub Commit()
        mtrnMySql.Commit()
    End Sub

    Public Sub Rollback()
        mtrnMySql.Rollback()
    End Sub

End Class

'コマンド
Public Class OracleCommand

    Private mcmdMySql As New MySqlCommand

    ''' <summary>
    ''' 保持するだけ。コマンドは接続中のトランザクションで実行される。
    ''' </summary>
    Public Property Transaction As OracleTransaction

    Public Property CommandText As String
        Get
            Return mcmdMySql.CommandText
        End Get
        Set(ByVal value As String)
            mcmdMySql.CommandText = value
        End Set
    End Property

    Public Property CommandType As CommandType
        Get
            Return mcmdMySql.CommandType
        End Get
        Set(ByVal value As CommandType)
            mcmdMySql.CommandType = value
        End Set
    End Property

    ''' <summary>
    ''' Write-only in this stub; the Oracle client's OracleCommand.Connection can also be read.
    ''' </summary>
    Public WriteOnly Property Connection As OracleConnection
        Set(ByVal value As OracleConnection)
            mcmdMySql.Connection = value.mcnnMySql
        End Set
    End Property

    Public Function ExecuteReader() As OracleDataReader
        Return New OracleDataReader(mcmdMySql.ExecuteReader())
    End Function

    Public Function ExecuteNonQuery() As Integer
        Return mcmdMySql.ExecuteNonQuery()
    End Function

End Class

'データリーダー (DataTable.Load が受け取るので DbDataReader の全メンバーを渡す)
Public Class OracleDataReader
    Inherits DbDataReader

    Private mdrdMySql As MySqlDataReader

    Friend Sub New(ByVal drdMySql As MySqlDataReader)
        mdrdMySql = drdMySql
    End Sub

    Default Public Overrides ReadOnly Property Item(ByVal ordinal As Integer) As Object
        Get
            Return mdrdMySql.Item(ordinal)
        End Get
    End Property

    Default Public Overrides ReadOnly Property Item(ByVal name As String) As Object
        Get
            Return mdrdMySql.Item(name)
        End Get
    End Property

    Public Overrides ReadOnly Property Depth As Integer
        Get
            Return mdrdMySql.Depth
        End Get
    End Property

    Public Overrides ReadOnly Property FieldCount As Integer
        Get
            Return mdrdMySql.FieldCount
        End Get
    End Property

    Public Overrides ReadOnly Property HasRows As Boolean
        Get
            Return mdrdMySql.HasRows
        End Get
    End Property

    Public Overrides ReadOnly Property IsClosed As Boolean
        Get
            Return mdrdMySql.IsClosed
        End Get
    End Property

    Public Overrides ReadOnly Property RecordsAffected As Integer
        Get
            Return mdrdMySql.RecordsAffected
        End Get
    End Property

    Public Overrides Function Read() As Boolean
        Return mdrdMySql.Read()
    End Function

    Public Overrides Function NextResult() As Boolean
        Return mdrdMySql.NextResult()
    End Function

    Public Overrides Sub Close()
        mdrdMySql.Close()
    End Sub

    Public Overrides Function GetSchemaTable() As DataTable
        Return mdrdMySql.GetSchemaTable()
    End Function

    Public Overrides Function GetBoolean(ByVal ordinal As Integer) As Boolean
        Return mdrdMySql.GetBoolean(ordinal)
    End Function

    Public Overrides Function GetByte(ByVal ordinal As Integer) As Byte
        Return mdrdMySql.GetByte(ordinal)
    End Function

    Public Overrides Function GetBytes(ByVal ordinal As Integer, ByVal dataOffset As Long, ByVal buffer() As Byte, ByVal bufferOffset As Integer, ByVal length As Integer) As Long
        Return mdrdMySql.GetBytes(ordinal, dataOffset, buffer, bufferOffset, length)
    End Function

    Public Overrides Function GetChar(ByVal ordinal As Integer) As Char
        Return mdrdMySql.GetChar(ordinal)
    End Function

    Public Overrides Function GetChars(ByVal ordinal As Integer, ByVal dataOffset As Long, ByVal buffer() As Char, ByVal bufferOffset As Integer, ByVal length As Integer) As Long
        Return mdrdMySql.GetChars(ordinal, dataOffset, buffer, bufferOffset, length)
    End Function

    Public Overrides Function GetDataTypeName(ByVal ordinal As Integer) As String
        Return mdrdMySql.GetDataTypeName(ordinal)
    End Function

    Public Overrides Function GetDateTime(ByVal ordinal As Integer) As Date
        Return mdrdMySql.GetDateTime(ordinal)
    End Function

    Public Overrides Function GetDecimal(ByVal ordinal As Integer) As Decimal
        Return mdrdMySql.GetDecimal(ordinal)
    End Function

    Public Overrides Function GetDouble(ByVal ordinal As Integer) As Double
        Return mdrdMySql.GetDouble(ordinal)
    End Function

    Public Overrides Function GetEnumerator() As IEnumerator
        Return mdrdMySql.GetEnumerator()
    End Function

    Public Overrides Function GetFieldType(ByVal ordinal As Integer) As Type
        Return mdrdMySql.GetFieldType(ordinal)
    End Function

    Public Overrides Function GetFloat(ByVal ordinal As Integer) As Single
        Return mdrdMySql.GetFloat(ordinal)
    End Function

    Public Overrides Function GetGuid(ByVal ordinal As Integer) As Guid
        Return mdrdMySql.GetGuid(ordinal)
    End Function

    Public Overrides Function GetInt16(ByVal ordinal As Integer) As Short
        Return mdrdMySql.GetInt16(ordinal)
    End Function

    Public Overrides Function GetInt32(ByVal ordinal As Integer) As Integer
        Return mdrdMySql.GetInt32(ordinal)
    End Function

    Public Overrides Function GetInt64(ByVal ordinal As Integer) As Long
        Return mdrdMySql.GetInt64(ordinal)
    End Function

    Public Overrides Function GetName(ByVal ordinal As Integer) As String
        Return mdrdMySql.GetName(ordinal)
    End Function

    Public Overrides Function GetOrdinal(ByVal name As String) As Integer
        Return mdrdMySql.GetOrdinal(name)
    End Function

    Public Overrides Function GetString(ByVal ordinal As Integer) As String
        Return mdrdMySql.GetString(ordinal)
    End Function

    Public Overrides Function GetValue(ByVal ordinal As Integer) As Object
        Return mdrdMySql.GetValue(ordinal)
    End Function

    Public Overrides Function GetValues(ByVal values() As Object) As Integer
        Return mdrdMySql.GetValues(values)
    End Function

    Public Overrides Function IsDBNull(ByVal ordinal As Integer) As Boolean
        Return mdrdMySql.IsDBNull(ordinal)
    End Function

End Class
