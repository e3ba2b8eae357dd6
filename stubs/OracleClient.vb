''************************************************************************************************
'' Stand-in for Oracle's client (System.Data.OracleClient) and server, which can't be had here:
'' every statement is handed on to MariaDB (started by start-db.sh beside this file) through
'' MySqlConnector, in sql_mode ORACLE. Only the members that clsKIKAMF and its callers use.
''************************************************************************************************

Public Class OracleConnection
    Friend mcnnMaria As MySqlConnection

    ''' <summary>
    ''' This stub parses the string with MySqlConnector's keywords (host in Data Source, Port,
    ''' Database), not with the Oracle client's.
    ''' </summary>
    Public Property ConnectionString As String

    Public Sub Open()
        ' As on Oracle, every command runs in the connection's open transaction, whatever the
        ' command's Transaction holds.
        Dim bldMaria As New MySqlConnectionStringBuilder(ConnectionString) With {.IgnoreCommandTransaction = True}
        mcnnMaria = New MySqlConnection(bldMaria.ConnectionString)
        mcnnMaria.Open()
        ' Oracle reads '' as NULL.
        Call New MySqlCommand("SET SESSION sql_mode = 'ORACLE,EMPTY_STRING_IS_NULL'", mcnnMaria).ExecuteNonQuery()
    End Sub

    Public Sub Close()
        mcnnMaria.Close()
    End Sub

    Public Function BeginTransaction() As OracleTransaction
        Return New OracleTransaction With {.mtrnMaria = mcnnMaria.BeginTransaction()}
    End Function
End Class

Public Class OracleTransaction
    Friend mtrnMaria As MySqlTransaction

    Public Sub Commit()
        mtrnMaria.Commit()
    End Sub

    Public Sub Rollback()
        mtrnMaria.Rollback()
    End Sub
End Class

Public Class OracleCommand
    ' "X = Y(+)", first after WHERE or behind an AND.
    Private Const mstrOuter As String = "(?<=\bWHERE)\s+(?<on>[\w.]+\s*=\s*[\w.]+)\(\+\)\s+AND\b|\s+AND\s+(?<on>[\w.]+\s*=\s*[\w.]+)\(\+\)"

    Public Property CommandText As String
    ''' <summary>
    ''' Never read: every command goes out as plain text, whereas the real OracleCommand calls a
    ''' stored procedure when this is CommandType.StoredProcedure.
    ''' </summary>
    Public Property CommandType As CommandType = CommandType.Text
    Public Property Connection As OracleConnection
    ''' <summary>
    ''' Kept for the caller; MariaDB runs every command in the connection's open transaction.
    ''' </summary>
    Public Property Transaction As OracleTransaction

    Public Function ExecuteReader() As OracleDataReader
        Return New OracleDataReader(fncMariaCommand().ExecuteReader())
    End Function

    Public Function ExecuteNonQuery() As Integer
        Return fncMariaCommand().ExecuteNonQuery()
    End Function

    ''' <summary>
    ''' MariaDB has no (+): "FROM T1 A , T2 B WHERE ... AND X = B.Y(+)" is handed on as
    ''' "FROM T1 A LEFT JOIN T2 B ON X = B.Y WHERE ...", the (+) side being the second table.
    ''' </summary>
    Private Function fncMariaCommand() As MySqlCommand
        Dim strSQL As String = CommandText
        Dim mtcOuter As MatchCollection = Regex.Matches(strSQL, mstrOuter, RegexOptions.IgnoreCase)
        If mtcOuter.Count > 0 Then
            Dim strOn As String = String.Join(" AND ", mtcOuter.Select(Function(m) m.Groups("on").Value))
            strSQL = Regex.Replace(strSQL, mstrOuter, "", RegexOptions.IgnoreCase)
            strSQL = Regex.Replace(strSQL, "\bFROM\s+(\w+\s+\w+)\s*,\s*(\w+\s+\w+)", "FROM $1 LEFT JOIN $2 ON " & strOn, RegexOptions.IgnoreCase)
        End If
        Return New MySqlCommand(strSQL, Connection.mcnnMaria)
    End Function
End Class

''' <summary>
''' MariaDB's reader, as a DbDataReader so that DataTable.Load takes it.
''' </summary>
Public Class OracleDataReader
    Inherits DbDataReader

    Private ReadOnly mdrdMaria As MySqlDataReader

    Friend Sub New(drdMaria As MySqlDataReader)
        mdrdMaria = drdMaria
    End Sub

    Default Public Overrides ReadOnly Property Item(ordinal As Integer) As Object
        Get
            Return mdrdMaria(ordinal)
        End Get
    End Property

    Default Public Overrides ReadOnly Property Item(name As String) As Object
        Get
            Return mdrdMaria(name)
        End Get
    End Property

    Public Overrides ReadOnly Property Depth As Integer
        Get
            Return mdrdMaria.Depth
        End Get
    End Property

    Public Overrides ReadOnly Property FieldCount As Integer
        Get
            Return mdrdMaria.FieldCount
        End Get
    End Property

    Public Overrides ReadOnly Property HasRows As Boolean
        Get
            Return mdrdMaria.HasRows
        End Get
    End Property

    Public Overrides ReadOnly Property IsClosed As Boolean
        Get
            Return mdrdMaria.IsClosed
        End Get
    End Property

    Public Overrides ReadOnly Property RecordsAffected As Integer
        Get
            Return mdrdMaria.RecordsAffected
        End Get
    End Property

    Public Overrides Function Read() As Boolean
        Return mdrdMaria.Read()
    End Function

    Public Overrides Function NextResult() As Boolean
        Return mdrdMaria.NextResult()
    End Function

    Public Overrides Sub Close()
        mdrdMaria.Close()
    End Sub

    Public Overrides Function GetSchemaTable() As DataTable
        Return mdrdMaria.GetSchemaTable()
    End Function

    Public Overrides Function GetEnumerator() As IEnumerator
        Return mdrdMaria.GetEnumerator()
    End Function

    Public Overrides Function GetName(ordinal As Integer) As String
        Return mdrdMaria.GetName(ordinal)
    End Function

    Public Overrides Function GetOrdinal(name As String) As Integer
        Return mdrdMaria.GetOrdinal(name)
    End Function

    Public Overrides Function GetDataTypeName(ordinal As Integer) As String
        Return mdrdMaria.GetDataTypeName(ordinal)
    End Function

    Public Overrides Function GetFieldType(ordinal As Integer) As Type
        Return mdrdMaria.GetFieldType(ordinal)
    End Function

    Public Overrides Function GetValue(ordinal As Integer) As Object
        Return mdrdMaria.GetValue(ordinal)
    End Function

    Public Overrides Function GetValues(values() As Object) As Integer
        Return mdrdMaria.GetValues(values)
    End Function

    Public Overrides Function IsDBNull(ordinal As Integer) As Boolean
        Return mdrdMaria.IsDBNull(ordinal)
    End Function

    Public Overrides Function GetBoolean(ordinal As Integer) As Boolean
        Return mdrdMaria.GetBoolean(ordinal)
    End Function

    Public Overrides Function GetByte(ordinal As Integer) As Byte
        Return mdrdMaria.GetByte(ordinal)
    End Function

    Public Overrides Function GetBytes(ordinal As Integer, dataOffset As Long, buffer() As Byte, bufferOffset As Integer, length As Integer) As Long
        Return mdrdMaria.GetBytes(ordinal, dataOffset, buffer, bufferOffset, length)
    End Function

    Public Overrides Function GetChar(ordinal As Integer) As Char
        Return mdrdMaria.GetChar(ordinal)
    End Function

    Public Overrides Function GetChars(ordinal As Integer, dataOffset As Long, buffer() As Char, bufferOffset As Integer, length As Integer) As Long
        Return mdrdMaria.GetChars(ordinal, dataOffset, buffer, bufferOffset, length)
    End Function

    Public Overrides Function GetDateTime(ordinal As Integer) As Date
        Return mdrdMaria.GetDateTime(ordinal)
    End Function

    Public Overrides Function GetDecimal(ordinal As Integer) As Decimal
        Return mdrdMaria.GetDecimal(ordinal)
    End Function

    Public Overrides Function GetDouble(ordinal As Integer) As Double
        Return mdrdMaria.GetDouble(ordinal)
    End Function

    Public Overrides Function GetFloat(ordinal As Integer) As Single
        Return mdrdMaria.GetFloat(ordinal)
    End Function

    Public Overrides Function GetGuid(ordinal As Integer) As Guid
        Return mdrdMaria.GetGuid(ordinal)
    End Function

    Public Overrides Function GetInt16(ordinal As Integer) As Short
        Return mdrdMaria.GetInt16(ordinal)
    End Function

    Public Overrides Function GetInt32(ordinal As Integer) As Integer
        Return mdrdMaria.GetInt32(ordinal)
    End Function

    Public Overrides Function GetInt64(ordinal As Integer) As Long
        Return mdrdMaria.GetInt64(ordinal)
    End Function

    Public Overrides Function GetString(ordinal As Integer) As String
        Return mdrdMaria.GetString(ordinal)
    End Function
End Class
