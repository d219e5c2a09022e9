' Stand-in for System.Data.OleDb (and System.Data.CommandType), whose Mono build is not
' implemented: the members the program calls, handed on to SQLite files through
' Mono.Data.Sqlite. "Data Source" in the connection string names the database file;
' parameters bind by position, as OleDb binds them, for both "?" and "@name" markers;
' "SELECT @@IDENTITY" gives the row id of the last insert on the connection.
Imports System.Text
Imports Mono.Data.Sqlite

Namespace Global.System.Data

    Public Enum CommandType
        Text = 1
    End Enum

End Namespace

Namespace Global.System.Data.OleDb

    Public Class OleDbConnection
        Implements IDisposable

        Friend ReadOnly Connection As SqliteConnection

        Public Sub New(ByVal ConnectionString As String)
            Dim file As String = ""
            For Each part As String In ConnectionString.Split(";"c)
                Dim pair = part.Split(New Char() {"="c}, 2)
                If pair.Length = 2 AndAlso pair(0).Trim.ToLower = "data source" Then file = pair(1).Trim
            Next
            Connection = New SqliteConnection("Data Source=" & file & ";FailIfMissing=True")
        End Sub

        Public Sub Open()
            Connection.Open()
        End Sub

        Public Sub Close()
            Connection.Close()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Connection.Dispose()
        End Sub
    End Class

    Public Class OleDbParameterCollection
        Friend ReadOnly Values As New List(Of Object)

        Public Sub AddWithValue(ByVal Name As String, ByVal Value As Object)
            Values.Add(Value)
        End Sub
    End Class

    Public Class OleDbCommand
        Implements IDisposable

        Public Property CommandText As String
        Public Property Connection As OleDbConnection
        Public Property CommandType As CommandType = CommandType.Text
        Public ReadOnly Parameters As New OleDbParameterCollection

        Public Sub New()
        End Sub

        Public Sub New(ByVal CommandText As String, ByVal Connection As OleDbConnection)
            Me.CommandText = CommandText
            Me.Connection = Connection
        End Sub

        ''' <summary>
        ''' The SQLite command: each "?" or "@name" marker outside quotes becomes @p0, @p1, ...
        ''' in order of appearance, bound to the parameters in the order they were added.
        ''' </summary>
        Private Function Prepare() As SqliteCommand
            Dim sql As New StringBuilder
            Dim text = CommandText.Replace("@@IDENTITY", "last_insert_rowid()")
            Dim marker As Integer = 0
            Dim quote As Char = Nothing
            Dim i As Integer = 0
            While i < text.Length
                Dim c As Char = text(i)
                If quote <> Nothing Then
                    If c = quote Then quote = Nothing
                    sql.Append(c)
                ElseIf c = "'"c OrElse c = """"c Then
                    quote = c
                    sql.Append(c)
                ElseIf c = "?"c OrElse (c = "@"c AndAlso i + 1 < text.Length AndAlso (Char.IsLetter(text(i + 1)) OrElse text(i + 1) = "_"c)) Then
                    If c = "@"c Then
                        While i + 1 < text.Length AndAlso (Char.IsLetterOrDigit(text(i + 1)) OrElse text(i + 1) = "_"c)
                            i += 1
                        End While
                    End If
                    sql.Append("@p" & marker)
                    marker += 1
                Else
                    sql.Append(c)
                End If
                i += 1
            End While
            Dim cmd As New SqliteCommand(sql.ToString, Connection.Connection)
            For p As Integer = 0 To marker - 1
                Dim value As Object = If(p < Parameters.Values.Count, Parameters.Values(p), DBNull.Value)
                ' SQLite has no time type: a time of day is stored as its text.
                If TypeOf value Is TimeSpan Then value = value.ToString()
                cmd.Parameters.AddWithValue("@p" & p, value)
            Next
            Return cmd
        End Function

        Public Function ExecuteReader() As OleDbDataReader
            Return New OleDbDataReader(Prepare().ExecuteReader())
        End Function

        Public Function ExecuteNonQuery() As Integer
            Return Prepare().ExecuteNonQuery()
        End Function

        Public Function ExecuteScalar() As Object
            Return Prepare().ExecuteScalar()
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class OleDbDataReader
        Implements IDisposable

        Private ReadOnly Reader As SqliteDataReader

        Friend Sub New(ByVal Reader As SqliteDataReader)
            Me.Reader = Reader
        End Sub

        Public Function Read() As Boolean
            Return Reader.Read()
        End Function

        Public ReadOnly Property HasRows As Boolean
            Get
                Return Reader.HasRows
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal Name As String) As Object
            Get
                Return Reader(Name)
            End Get
        End Property

        Public Sub Close()
            Reader.Close()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Reader.Dispose()
        End Sub
    End Class

End Namespace
