' Stand-in for System.Data.OleDb off Windows (see README), where Mono's OleDb is not implemented.
' Only the members the program calls. Provider Microsoft.Jet.OLEDB.4.0: the Data Source is a SQLite
' file (Mono.Data.Sqlite) with Access's YEAR and Format functions; SQLNCLI11 hands on to SqlClient;
' any other provider is not registered.
Imports System.Data.Common
Imports System.Data.SqlClient
Imports Mono.Data.Sqlite

Namespace Global.System.Data.OleDb

    Public Class OleDbConnection
        Implements IDisposable

        Private m_ConnectionString As String = ""
        Friend Inner As DbConnection

        Shared Sub New()
            SqliteFunction.RegisterFunction(GetType(JetYear))
            SqliteFunction.RegisterFunction(GetType(JetFormat))
        End Sub

        Public Sub New()
        End Sub

        Public Sub New(connectionString As String)
            Me.ConnectionString = connectionString
        End Sub

        Public Property ConnectionString As String
            Get
                Return m_ConnectionString
            End Get
            Set(value As String)
                If State = ConnectionState.Open Then Throw New InvalidOperationException("The connection is open.")
                m_ConnectionString = value
                If Inner IsNot Nothing Then Inner.Dispose()
                Inner = Nothing
            End Set
        End Property

        Public ReadOnly Property State As ConnectionState
            Get
                If Inner Is Nothing Then Return ConnectionState.Closed
                Return Inner.State
            End Get
        End Property

        Public Sub Open()
            If Inner Is Nothing Then Inner = CreateInner()
            Inner.Open()
        End Sub

        Private Function CreateInner() As DbConnection
            Dim keys As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            For Each part As String In m_ConnectionString.Split(";"c)
                Dim eq As Integer = part.IndexOf("="c)
                If eq > 0 Then keys(part.Substring(0, eq).Trim()) = part.Substring(eq + 1).Trim()
            Next
            Dim provider As String = If(keys.ContainsKey("Provider"), keys("Provider"), "")
            If provider.Equals("Microsoft.Jet.OLEDB.4.0", StringComparison.OrdinalIgnoreCase) Then
                Dim path As String = keys("Data Source").Replace("\"c, "/"c)
                If Not IO.File.Exists(path) Then Throw New IO.FileNotFoundException("Could not find file '" & keys("Data Source") & "'.", path)
                Return New SqliteConnection("Data Source=" & path)
            End If
            If provider.Equals("SQLNCLI11", StringComparison.OrdinalIgnoreCase) Then
                Return New SqlConnection("Data Source=" & keys("Server") & ";Initial Catalog=" & keys("Database") & ";User ID=" & keys("UID") & ";Password=" & keys("PWD"))
            End If
            Throw New InvalidOperationException("The '" & provider & "' provider is not registered on the local machine.")
        End Function

        Public Sub Close()
            If Inner IsNot Nothing Then Inner.Close()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            If Inner IsNot Nothing Then Inner.Dispose()
            Inner = Nothing
        End Sub

    End Class

    Public Class OleDbCommand
        Implements IDisposable

        Public Property Connection As OleDbConnection
        Public Property CommandText As String = ""

        Public Function ExecuteNonQuery() As Integer
            If Connection Is Nothing OrElse Connection.State <> ConnectionState.Open Then Throw New InvalidOperationException("ExecuteNonQuery requires an open and available Connection.")
            Using cmd As DbCommand = Connection.Inner.CreateCommand()
                cmd.CommandText = CommandText
                Return cmd.ExecuteNonQuery()
            End Using
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub

    End Class

    Public Class OleDbDataAdapter
        Implements IDisposable

        Private ReadOnly m_Sql As String
        Private ReadOnly m_Connection As OleDbConnection
        Private ReadOnly m_Owned As Boolean

        Public Sub New()
        End Sub

        Public Sub New(selectCommandText As String, selectConnection As OleDbConnection)
            m_Sql = selectCommandText
            m_Connection = selectConnection
        End Sub

        Public Sub New(selectCommandText As String, selectConnectionString As String)
            m_Sql = selectCommandText
            m_Connection = New OleDbConnection(selectConnectionString)
            m_Owned = True
        End Sub

        Private Function Inner() As DbDataAdapter
            ' Fill opens a closed connection here and leaves it open afterwards, unlike the
            ' library's DbDataAdapter.Fill, which closes a connection again after filling if it
            ' found it closed.
            If m_Connection.State <> ConnectionState.Open Then m_Connection.Open()
            If TypeOf m_Connection.Inner Is SqliteConnection Then Return New SqliteDataAdapter(m_Sql, CType(m_Connection.Inner, SqliteConnection))
            Return New SqlDataAdapter(m_Sql, CType(m_Connection.Inner, SqlConnection))
        End Function

        Public Function Fill(dataSet As DataSet, srcTable As String) As Integer
            Using a As DbDataAdapter = Inner()
                Return a.Fill(dataSet, srcTable)
            End Using
        End Function

        Public Function Fill(dataTable As DataTable) As Integer
            Using a As DbDataAdapter = Inner()
                Return a.Fill(dataTable)
            End Using
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            If m_Owned Then m_Connection.Dispose()
        End Sub

    End Class

    ''' <summary>Access's YEAR(date).</summary>
    <SqliteFunction(Name:="YEAR", Arguments:=1, FuncType:=FunctionType.Scalar)>
    Friend Class JetYear
        Inherits SqliteFunction
        Public Overrides Function Invoke(args() As Object) As Object
            If args(0) Is Nothing OrElse args(0) Is DBNull.Value Then Return DBNull.Value
            Return ToDate(args(0)).Year
        End Function

        ''' <summary>A date as the SQLite file holds it (ISO text).</summary>
        Friend Shared Function ToDate(value As Object) As Date
            Return Date.Parse(Convert.ToString(value, Globalization.CultureInfo.InvariantCulture), Globalization.CultureInfo.InvariantCulture)
        End Function
    End Class

    ''' <summary>Access's Format(date, pattern), for patterns such as 'dd/MM/yyyy HH:mm'.</summary>
    <SqliteFunction(Name:="FORMAT", Arguments:=2, FuncType:=FunctionType.Scalar)>
    Friend Class JetFormat
        Inherits SqliteFunction
        Public Overrides Function Invoke(args() As Object) As Object
            If args(0) Is Nothing OrElse args(0) Is DBNull.Value Then Return DBNull.Value
            Return JetYear.ToDate(args(0)).ToString(CStr(args(1)), Globalization.CultureInfo.InvariantCulture)
        End Function
    End Class

End Namespace
