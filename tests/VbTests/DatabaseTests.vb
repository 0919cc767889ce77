Imports System.Data.SqlServerCe
Imports System.IO
Imports IxraVik
Imports Mono.Data.Sqlite

''' <summary>
''' xUnit makes a new instance for each test, so every test gets its own folder, database file and
''' three-row table, and the connection is closed after it.
''' </summary>
Public Class DatabaseTests
    Implements IDisposable

    ''' <summary>
    ''' The GUID name keeps each instance's folder apart from every other run.
    ''' </summary>
    Private ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))

    Public Sub New()
        Directory.CreateDirectory(Folder)
        ' DataDir must be set before opening, because the connection string points at
        ' |DataDirectory|.
        DB.DataDir = Folder
        ' The file is created first, because opening a missing file is refused, as
        ' OpensAndClosesTheDatabase shows.
        SqliteConnection.CreateFile(Path.Combine(Folder, "songs.sdf"))
        Assert.Equal("ok", DB.DBFunc.OpenMyConnection("Data Source=|DataDirectory|\songs.sdf"))
        Execute("CREATE TABLE [Songs] ([Title] NVARCHAR(100), [Artist] NVARCHAR(100), [Note] NVARCHAR(100), [Played] DATETIME, [Liked] BIT, [Rating] SMALLINT, [Stars] TINYINT, [Plays] INT, [Price] MONEY, [Seconds] BIGINT, [Thumb] VARBINARY(100), [Cover] IMAGE)")
        ' Two rows share the title Blues but not the artist, for the multi-row and two-key
        ' updates. The doubled quotes store Rock'n'Roll.
        Execute("INSERT INTO [Songs] ([Title], [Artist]) VALUES ('Rock''n''Roll', 'A'), ('Blues', 'A'), ('Blues', 'B')")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Closes the shared connection before the folder and its database file are deleted.
        DB.DBFunc.CloseMyConnection()
        Directory.Delete(Folder, True)
    End Sub

    Private Shared Sub Execute(ByVal sql As String)
        Using command As New SqlCeCommand With {.Connection = DB.DBFunc.MyConnection, .CommandText = sql}
            command.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Reads back what the stand-in stored, straight from the SQLite file.
    ''' </summary>
    Private Function Read(ByVal column As String, ByVal title As String, Optional ByVal artist As String = "A") As Object
        ' Reads through a separate connection, so the check does not go through DBFunc. The column
        ' name is joined into the SQL, and only fixed names from the tests reach it.
        Using connection As New SqliteConnection("Data Source=" & Path.Combine(Folder, "songs.sdf"))
            connection.Open()
            Using command As New SqliteCommand("SELECT [" & column & "] FROM [Songs] WHERE [Title] = @Title AND [Artist] = @Artist", connection)
                command.Parameters.AddWithValue("@Title", title)
                command.Parameters.AddWithValue("@Artist", artist)
                Return command.ExecuteScalar()
            End Using
        End Using
    End Function

    <Fact>
    Public Sub OpensAndClosesTheDatabase()
        Assert.Equal(ConnectionState.Open, DB.DBFunc.MyConnection.State)
        DB.DBFunc.CloseMyConnection()
        Assert.Equal(ConnectionState.Closed, DB.DBFunc.MyConnection.State)
        Dim missing As String = "Data Source=|DataDirectory|\nofile.sdf"
        ' The expected text is taken from opening the same missing file directly.
        Dim refused As Exception = Record.Exception(Sub() Call New SqlCeConnection With {.ConnectionString = missing}.Open())
        ' OpenMyConnection returns the error message instead of throwing, and it creates no file.
        Assert.Equal(refused.Message, DB.DBFunc.OpenMyConnection(missing))
        Assert.False(File.Exists(Path.Combine(Folder, "nofile.sdf")))
    End Sub

    <Fact>
    Public Sub UpdatesTheRowsThatMatchTheKey()
        ' Single quotes in the value are doubled inside the generated condition.
        Assert.Equal("Title = 'O''Neil'", DB.DBFunc.ValidSelectStatement("Title", "O'Neil"))
        ' The number of rows changed comes back as a string.
        Assert.Equal("1", DB.DBFunc.UpdateDataDB("Songs", "Note", "it's 3", "Title", "Rock'n'Roll"))
        Assert.Equal("it's 3", Read("Note", "Rock'n'Roll"))
        Assert.Equal("2", DB.DBFunc.UpdateDataDB("Songs", "Note", "x", "Title", "Blues"))
        ' A second key narrows the two Blues rows down to the one by artist B.
        Assert.Equal("1", DB.DBFunc.UpdateDataDBTwo("Songs", "Note", "y", "Title", "Blues", "Artist", "B"))
        Assert.Equal("x", Read("Note", "Blues", "A"))
        Assert.Equal("y", Read("Note", "Blues", "B"))
        Assert.Equal("0", DB.DBFunc.UpdateDataDB("Songs", "Note", "z", "Title", "Jazz"))
        ' Failures come back as the database's error text rather than as an exception.
        Assert.Contains("no such table", DB.DBFunc.UpdateDataDB("Albums", "Note", "z", "Title", "Jazz"))
    End Sub

    <Fact>
    Public Sub StoresEachTypeUnchanged()
        Dim played As New Date(2024, 3, 5, 14, 30, 0)
        Dim picture As Byte() = {137, 80, 78, 71, 0, 255}
        ' Each value is passed as a typed object, so it is read back with the same CLR type and
        ' compared without conversion.
        Assert.Equal("1", DB.DBFunc.UpdateDataDBObject("Songs", "Played", played, "Title", "Rock'n'Roll"))
        Assert.Equal("1", DB.DBFunc.UpdateDataDBObject("Songs", "Liked", True, "Title", "Rock'n'Roll"))
        Assert.Equal("1", DB.DBFunc.UpdateDataDBObject("Songs", "Rating", -3S, "Title", "Rock'n'Roll"))
        Assert.Equal("1", DB.DBFunc.UpdateDataDBObject("Songs", "Stars", CByte(5), "Title", "Rock'n'Roll"))
        Assert.Equal("1", DB.DBFunc.UpdateDataDBObject("Songs", "Plays", 123456, "Title", "Rock'n'Roll"))
        Assert.Equal("1", DB.DBFunc.UpdateDataDBObject("Songs", "Price", 12.34D, "Title", "Rock'n'Roll"))
        Assert.Equal("1", DB.DBFunc.UpdateDataDBObject("Songs", "Seconds", 9876543210L, "Title", "Rock'n'Roll"))
        Assert.Equal("1", DB.DBFunc.UpdateDataDBObject("Songs", "Thumb", picture, "Title", "Rock'n'Roll"))
        ' The IMAGE column is written through its own method, yet gives back the same bytes.
        Assert.Equal("1", DB.DBFunc.UpdateDataDBImages("Songs", "Cover", picture, "Title", "Rock'n'Roll"))

        Assert.Equal(played, Read("Played", "Rock'n'Roll"))
        Assert.Equal(True, Read("Liked", "Rock'n'Roll"))
        Assert.Equal(-3S, Read("Rating", "Rock'n'Roll"))
        Assert.Equal(CByte(5), Read("Stars", "Rock'n'Roll"))
        Assert.Equal(123456, Read("Plays", "Rock'n'Roll"))
        Assert.Equal(12.34D, Read("Price", "Rock'n'Roll"))
        Assert.Equal(9876543210L, Read("Seconds", "Rock'n'Roll"))
        Assert.Equal(picture, Read("Thumb", "Rock'n'Roll"))
        Assert.Equal(picture, Read("Cover", "Rock'n'Roll"))
    End Sub
End Class
