' Stand-in for the maker's GBasic assembly: the database layer. The engine is SQLite (Mono.Data.Sqlite),
' a file just like the Access database it stands in for. A DSN (GDsn) names the file; the SQL given
' is run as it is, except Jet's DISTINCTROW, which SQLite knows as DISTINCT.
Imports System.Data
Imports System.IO
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Namespace GBasic

    ''' <summary>
    ''' One connection, its transaction and the queries run on it.
    ''' </summary>
    Public Class GMDB
        Implements IDisposable

        ''' <summary>ErrNumber set when there is no open connection.</summary>
        Public Const ErrConnectionLost As Integer = 10

        Private Connection As SqliteConnection
        Private Transaction As SqliteTransaction
        Private TransactionDepth As Integer
        Private TransactionFailed As Boolean
        Private MyBaseType As GDeclaration.EDBDriverType = GDeclaration.EDBDriverType.EDBUnknown

        Public ReadOnly Property BaseType As GDeclaration.EDBDriverType
            Get
                Return MyBaseType
            End Get
        End Property

        ''' <summary>
        ''' Opens the database the DSN names.
        ''' </summary>
        Public Function Init(ByVal Dsn As String) As Boolean
            Return Init(Dsn, GDeclaration.EDBJob.ModeInteractive, "", "")
        End Function

        ''' <summary>
        ''' The login and password are passed on by the caller but not checked: the stand-in engine
        ''' has no users.
        ''' </summary>
        Public Function Init(ByVal Dsn As String, ByVal Job As GDeclaration.EDBJob, ByVal Login As String, ByVal Password As String) As Boolean
            Dim entry As New GDsn
            Dim driver As GDeclaration.EDBDriverType
            If Not entry.Find(Dsn, driver) Then
                Fail("DSN " & Dsn & " not found", "Init", ErrConnectionLost)
                Return False
            End If
            Dim fileName As String = entry.DatabaseFile
            If Not File.Exists(fileName) Then
                Fail("Database file not found", "Init", ErrConnectionLost, fileName)
                Return False
            End If
            Try
                Dispose()
                Connection = New SqliteConnection("Data Source=" & fileName & ";Version=3")
                Connection.Open()
                MyBaseType = driver
                Return True
            Catch ex As Exception
                Connection = Nothing
                Fail(ex.Message, "Init", ErrConnectionLost, fileName)
                Return False
            End Try
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            If Connection IsNot Nothing Then
                If Transaction IsNot Nothing Then Transaction.Rollback()
                Connection.Dispose()
            End If
            Connection = Nothing
            Transaction = Nothing
            TransactionDepth = 0
        End Sub

        ''' <summary>
        ''' Opens a transaction; inside an open one it only counts the level, and the outer
        ''' EndTransaction commits or rolls back the whole.
        ''' </summary>
        Public Function BeginTransaction() As Boolean
            If Not IsOpen("BeginTransaction") Then Return False
            If TransactionDepth = 0 Then
                Transaction = Connection.BeginTransaction()
                TransactionFailed = False
            End If
            TransactionDepth += 1
            Return True
        End Function

        ''' <summary>
        ''' Commits when Result is True, otherwise rolls back. With no transaction open there is
        ''' nothing to end and the result is True.
        ''' </summary>
        Public Function EndTransaction(ByRef Result As Boolean) As Boolean
            If TransactionDepth = 0 Then Return True
            TransactionFailed = TransactionFailed OrElse Not Result
            TransactionDepth -= 1
            If TransactionDepth > 0 Then Return True
            Try
                If TransactionFailed Then
                    Transaction.Rollback()
                    Result = False
                Else
                    Transaction.Commit()
                End If
                Return True
            Catch ex As Exception
                Fail(ex.Message, "EndTransaction", 0)
                Result = False
                Return False
            Finally
                Transaction.Dispose()
                Transaction = Nothing
            End Try
        End Function

        ''' <summary>
        ''' Runs a statement; True when it ran, whatever the number of rows it touched.
        ''' </summary>
        Public Function ExecuteQuery(ByVal Query As String, ByVal ParamArray Values() As Object) As Boolean
            If Not IsOpen("ExecuteQuery") Then Return False
            Try
                Using command As SqliteCommand = MakeCommand(Query, Values)
                    command.ExecuteNonQuery()
                End Using
                Return True
            Catch ex As Exception
                Fail(ex.Message, "ExecuteQuery", 0, Query)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Runs a query (its values, if any, as in ExecuteQueryWithParameters) and reads its whole
        ''' result. Nbr is the number of rows; Result stands on the first row, and is there even when
        ''' no row came back.
        ''' </summary>
        Public Function ExecuteQueryWithResult(ByRef Query As String, ByRef Result As GMDBResultSet, ByRef Nbr As Integer, ByVal ParamArray Values() As Object) As Boolean
            Nbr = 0
            If Not ExecuteQueryWithParameters(Query, Result, Values) Then Return False
            Nbr = Result.RowCount
            Return True
        End Function

        Public Function ExecuteQueryWithResultNoNbr(ByRef Query As String, ByRef Result As GMDBResultSet) As Boolean
            Return ExecuteQueryWithParameters(Query, Result)
        End Function

        ''' <summary>
        ''' A query whose values come as parameters @p0, @p1, … in the order given.
        ''' </summary>
        Public Function ExecuteQueryWithParameters(ByVal Query As String, ByRef Result As GMDBResultSet, ByVal ParamArray Values() As Object) As Boolean
            Result = Nothing
            If Not IsOpen("ExecuteQueryWithResult") Then Return False
            Try
                Using command As SqliteCommand = MakeCommand(Query, Values)
                    Using reader As IDataReader = command.ExecuteReader()
                        Result = New GMDBResultSet(reader)
                    End Using
                End Using
                Return True
            Catch ex As Exception
                Fail(ex.Message, "ExecuteQueryWithResult", 0, Query)
                Return False
            End Try
        End Function

        Private Function MakeCommand(ByVal Query As String, ByVal Values() As Object) As SqliteCommand
            Dim command As SqliteCommand = Connection.CreateCommand()
            command.CommandText = Regex.Replace(Query, "\bDISTINCTROW\b", "DISTINCT", RegexOptions.IgnoreCase)
            command.Transaction = Transaction
            For i As Integer = 0 To Values.Length - 1
                command.Parameters.AddWithValue("@p" & i, If(Values(i), DBNull.Value))
            Next
            Return command
        End Function

        Private Function IsOpen(ByVal Method As String) As Boolean
            If Connection IsNot Nothing Then Return True
            Fail("No connection", Method, ErrConnectionLost)
            Return False
        End Function

        Private Shared Sub Fail(ByVal Text As String, ByVal Method As String, ByVal ErrNumber As Integer, Optional ByVal Info As String = "")
            GBGlobal.TheGB.Error.InitWithString(Text, GDeclaration.EErrorLevel.ElError, "GMDB", Method, Info, "SQLite", ErrNumber)
        End Sub
    End Class

    ''' <summary>
    ''' A whole query result held in memory, so several can stay open while other queries run.
    ''' </summary>
    Public Class GMDBResultSet
        Private ReadOnly Names As New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
        Private ReadOnly Rows As New List(Of Object())
        Private Current As Integer
        Public ReadOnly rdoColumns As GMDBColumns

        Friend Sub New(ByVal Reader As IDataReader)
            For i As Integer = 0 To Reader.FieldCount - 1
                Dim name As String = Reader.GetName(i)
                name = name.Substring(name.LastIndexOf("."c) + 1)
                If Not Names.ContainsKey(name) Then Names.Add(name, i)
            Next
            While Reader.Read()
                Dim row(Reader.FieldCount - 1) As Object
                Reader.GetValues(row)
                Rows.Add(row)
            End While
            rdoColumns = New GMDBColumns(Me)
        End Sub

        Friend ReadOnly Property RowCount As Integer
            Get
                Return Rows.Count
            End Get
        End Property

        Public ReadOnly Property EOF As Boolean
            Get
                Return Current >= Rows.Count
            End Get
        End Property

        Public Sub MoveFirst()
            Current = 0
        End Sub

        Public Sub MoveNext()
            If Current < Rows.Count Then Current += 1
        End Sub

        Public Sub Close()
            Rows.Clear()
            Current = 0
        End Sub

        Friend Function ColumnIndex(ByVal Name As String) As Integer
            Dim index As Integer
            If Not Names.TryGetValue(Name, index) Then Throw New ArgumentException("Unknown column " & Name)
            Return index
        End Function

        Friend Function ValueAt(ByVal Index As Integer) As Object
            If EOF Then Throw New InvalidOperationException("No current row")
            Return Rows(Current)(Index)
        End Function
    End Class

    Public Class GMDBColumns
        Private ReadOnly ResultSet As GMDBResultSet

        Friend Sub New(ByVal ResultSet As GMDBResultSet)
            Me.ResultSet = ResultSet
        End Sub

        ''' <summary>A column by name, ignoring case.</summary>
        Default Public ReadOnly Property Item(ByVal Name As String) As GMDBColumn
            Get
                Return New GMDBColumn(ResultSet, ResultSet.ColumnIndex(Name))
            End Get
        End Property
    End Class

    ''' <summary>
    ''' A column of a result set; Value is its value on the current row (DBNull for NULL).
    ''' </summary>
    Public Class GMDBColumn
        Private ReadOnly ResultSet As GMDBResultSet
        Private ReadOnly Index As Integer

        Friend Sub New(ByVal ResultSet As GMDBResultSet, ByVal Index As Integer)
            Me.ResultSet = ResultSet
            Me.Index = Index
        End Sub

        Public ReadOnly Property Value As Object
            Get
                Return ResultSet.ValueAt(Index)
            End Get
        End Property
    End Class

End Namespace
