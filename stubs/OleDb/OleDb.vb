' Stand-in for System.Data.OleDb (Mono's throws NotImplementedException on every use).
' Only the members that SolmeVio_DB (003), SolmeVio_DB_TB (005) and ZenneNor (006) call. Each class
' hands the work on to System.Data.Odbc (unixODBC, e.g. the SQLite3 driver): the Provider keyword
' of the OLE DB connection string is dropped and the rest goes to ODBC, so
' "Provider=MSDASQL;Driver=SQLite3;Database=<file>" opens <file>. GetOleDbSchemaTable(Tables)
' asks the driver's SQLTables, whose columns 2 and 3 are TABLE_NAME and TABLE_TYPE as in OLE DB.
Imports System.Data.Odbc
Imports System.Runtime.InteropServices

Namespace Global.System.Data.OleDb

    Public NotInheritable Class OleDbSchemaGuid
        Public Shared ReadOnly Tables As Guid = New Guid("c8b52229-5cf3-11ce-ade5-00aa0044773d")
    End Class

    Public Class OleDbConnection
        Friend ReadOnly Odbc As OdbcConnection

        Public Sub New(ByVal connectionString As String)
            Odbc = New OdbcConnection(OdbcString(connectionString))
        End Sub

        ' Drops the Provider keyword; the other keywords are ODBC's own.
        Friend Shared Function OdbcString(ByVal connectionString As String) As String
            If connectionString Is Nothing Then Return Nothing
            Dim part, kept As String
            kept = ""
            For Each part In connectionString.Split(";"c)
                If part.Trim <> "" And Not part.Trim.ToLower.StartsWith("provider") Then kept = kept & part & ";"
            Next
            Return kept
        End Function

        Public Sub Open()
            Odbc.Open()
        End Sub

        Public Sub Close()
            Odbc.Close()
        End Sub

        ' The Tables rowset (restrictions are not used by the callers): catalogue, schema, name,
        ' type and remarks of each table and view, read through ODBC's SQLTables on a handle of its own.
        Public Function GetOleDbSchemaTable(ByVal schema As Guid, ByVal restrictions() As Object) As DataTable
            Dim dt As New DataTable("Tables")
            Dim col As String
            For Each col In New String() {"TABLE_CATALOG", "TABLE_SCHEMA", "TABLE_NAME", "TABLE_TYPE", "DESCRIPTION"}
                dt.Columns.Add(col, GetType(String))
            Next
            Dim env, dbc, stmt As IntPtr
            Dim outLen As Short
            Try
                Check(SQLAllocHandle(1, IntPtr.Zero, env))
                Check(SQLSetEnvAttr(env, 200, New IntPtr(3), 0))
                Check(SQLAllocHandle(2, env, dbc))
                Dim conn As String = Odbc.ConnectionString
                Check(SQLDriverConnect(dbc, IntPtr.Zero, conn, CShort(conn.Length), Nothing, 0, outLen, 0))
                Check(SQLAllocHandle(3, dbc, stmt))
                Check(SQLTables(stmt, IntPtr.Zero, 0, IntPtr.Zero, 0, IntPtr.Zero, 0, IntPtr.Zero, 0))
                Dim buf As New Text.StringBuilder(1024)
                Dim ind As IntPtr
                Dim i As Short
                Do While SQLFetch(stmt) = 0
                    Dim row As DataRow = dt.NewRow
                    For i = 1 To 5
                        buf.Length = 0
                        If SQLGetData(stmt, CUShort(i), 1, buf, New IntPtr(buf.Capacity), ind) = 0 And ind.ToInt64 >= 0 Then row(i - 1) = buf.ToString
                    Next
                    dt.Rows.Add(row)
                Loop
            Finally
                If stmt <> IntPtr.Zero Then SQLFreeHandle(3, stmt)
                If dbc <> IntPtr.Zero Then SQLDisconnect(dbc) : SQLFreeHandle(2, dbc)
                If env <> IntPtr.Zero Then SQLFreeHandle(1, env)
            End Try
            Return dt
        End Function

        Private Shared Sub Check(ByVal ret As Short)
            If ret <> 0 And ret <> 1 Then Throw New InvalidOperationException("ODBC call failed (" & ret & ")")
        End Sub

        Private Declare Ansi Function SQLAllocHandle Lib "odbc32.dll" (ByVal handleType As Short, ByVal inputHandle As IntPtr, ByRef outputHandle As IntPtr) As Short
        Private Declare Ansi Function SQLSetEnvAttr Lib "odbc32.dll" (ByVal env As IntPtr, ByVal attribute As Integer, ByVal value As IntPtr, ByVal length As Integer) As Short
        Private Declare Ansi Function SQLDriverConnect Lib "odbc32.dll" (ByVal dbc As IntPtr, ByVal window As IntPtr, ByVal inString As String, ByVal inLength As Short, ByVal outString As Text.StringBuilder, ByVal outMax As Short, ByRef outLength As Short, ByVal completion As UShort) As Short
        Private Declare Ansi Function SQLTables Lib "odbc32.dll" (ByVal stmt As IntPtr, ByVal catalog As IntPtr, ByVal catalogLen As Short, ByVal schema As IntPtr, ByVal schemaLen As Short, ByVal table As IntPtr, ByVal tableLen As Short, ByVal tableType As IntPtr, ByVal typeLen As Short) As Short
        Private Declare Ansi Function SQLFetch Lib "odbc32.dll" (ByVal stmt As IntPtr) As Short
        Private Declare Ansi Function SQLGetData Lib "odbc32.dll" (ByVal stmt As IntPtr, ByVal column As UShort, ByVal targetType As Short, ByVal target As Text.StringBuilder, ByVal bufferLength As IntPtr, ByRef indicator As IntPtr) As Short
        Private Declare Ansi Function SQLDisconnect Lib "odbc32.dll" (ByVal dbc As IntPtr) As Short
        Private Declare Ansi Function SQLFreeHandle Lib "odbc32.dll" (ByVal handleType As Short, ByVal handle As IntPtr) As Short
    End Class

    Public Class OleDbParameter
        Friend ReadOnly Odbc As OdbcParameter

        Public Sub New(ByVal name As String, ByVal value As Object)
            Odbc = New OdbcParameter(name, value)
        End Sub
    End Class

    Public Class OleDbParameterCollection
        Private ReadOnly Odbc As OdbcParameterCollection

        Friend Sub New(ByVal parameters As OdbcParameterCollection)
            Odbc = parameters
        End Sub

        Public Function Add(ByVal parameter As OleDbParameter) As OleDbParameter
            Odbc.Add(parameter.Odbc)
            Return parameter
        End Function

        Public Function AddWithValue(ByVal name As String, ByVal value As Object) As OleDbParameter
            Return Add(New OleDbParameter(name, value))
        End Function

        Public Sub Clear()
            Odbc.Clear()
        End Sub
    End Class

    Public Class OleDbCommand
        Implements IDisposable
        Friend ReadOnly Odbc As OdbcCommand
        Private mConnection As OleDbConnection
        Private mParameters As OleDbParameterCollection

        Public Sub New()
            Me.New(New OdbcCommand)
        End Sub

        Friend Sub New(ByVal command As OdbcCommand)
            Odbc = command
            mParameters = New OleDbParameterCollection(command.Parameters)
        End Sub

        Public Property CommandText() As String
            Get
                Return Odbc.CommandText
            End Get
            Set(ByVal value As String)
                Odbc.CommandText = value
            End Set
        End Property

        Public Property CommandType() As CommandType
            Get
                Return Odbc.CommandType
            End Get
            Set(ByVal value As CommandType)
                Odbc.CommandType = value
            End Set
        End Property

        Public Property Connection() As OleDbConnection
            Get
                Return mConnection
            End Get
            Set(ByVal value As OleDbConnection)
                mConnection = value
                Odbc.Connection = If(value Is Nothing, Nothing, value.Odbc)
            End Set
        End Property

        Public ReadOnly Property Parameters() As OleDbParameterCollection
            Get
                Return mParameters
            End Get
        End Property

        Public Function ExecuteNonQuery() As Integer
            Return Odbc.ExecuteNonQuery()
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            Odbc.Dispose()
        End Sub
    End Class

    Public Class OleDbDataAdapter
        Friend ReadOnly Odbc As OdbcDataAdapter
        Private mInsert, mDelete, mUpdate As OleDbCommand

        Public Sub New(ByVal selectCommandText As String, ByVal selectConnection As OleDbConnection)
            Odbc = New OdbcDataAdapter(selectCommandText, selectConnection.Odbc)
        End Sub

        Public Function FillSchema(ByVal dataSet As DataSet, ByVal schemaType As SchemaType, ByVal srcTable As String) As DataTable()
            Return Odbc.FillSchema(dataSet, schemaType, srcTable)
        End Function

        Public Function Fill(ByVal dataSet As DataSet, ByVal srcTable As String) As Integer
            Return Odbc.Fill(dataSet, srcTable)
        End Function

        Public Function Update(ByVal dataSet As DataSet, ByVal srcTable As String) As Integer
            Return Odbc.Update(dataSet, srcTable)
        End Function

        Public Property InsertCommand() As OleDbCommand
            Get
                Return mInsert
            End Get
            Set(ByVal value As OleDbCommand)
                mInsert = value
                Odbc.InsertCommand = If(value Is Nothing, Nothing, value.Odbc)
            End Set
        End Property

        Public Property DeleteCommand() As OleDbCommand
            Get
                Return mDelete
            End Get
            Set(ByVal value As OleDbCommand)
                mDelete = value
                Odbc.DeleteCommand = If(value Is Nothing, Nothing, value.Odbc)
            End Set
        End Property

        Public Property UpdateCommand() As OleDbCommand
            Get
                Return mUpdate
            End Get
            Set(ByVal value As OleDbCommand)
                mUpdate = value
                Odbc.UpdateCommand = If(value Is Nothing, Nothing, value.Odbc)
            End Set
        End Property
    End Class

    Public Class OleDbCommandBuilder
        Private ReadOnly Odbc As OdbcCommandBuilder

        Public Sub New()
            Odbc = New OdbcCommandBuilder
        End Sub

        Public Sub New(ByVal adapter As OleDbDataAdapter)
            Odbc = New OdbcCommandBuilder(adapter.Odbc)
        End Sub

        Public Property QuotePrefix() As String
            Get
                Return Odbc.QuotePrefix
            End Get
            Set(ByVal value As String)
                Odbc.QuotePrefix = value
            End Set
        End Property

        Public Property QuoteSuffix() As String
            Get
                Return Odbc.QuoteSuffix
            End Get
            Set(ByVal value As String)
                Odbc.QuoteSuffix = value
            End Set
        End Property

        Public Function QuoteIdentifier(ByVal unquotedIdentifier As String, ByVal connection As OleDbConnection) As String
            Return Odbc.QuoteIdentifier(unquotedIdentifier, connection.Odbc)
        End Function

        Public Function GetInsertCommand() As OleDbCommand
            Return New OleDbCommand(Odbc.GetInsertCommand())
        End Function

        Public Function GetDeleteCommand() As OleDbCommand
            Return New OleDbCommand(Odbc.GetDeleteCommand())
        End Function

        Public Function GetUpdateCommand() As OleDbCommand
            Return New OleDbCommand(Odbc.GetUpdateCommand())
        End Function
    End Class

End Namespace
