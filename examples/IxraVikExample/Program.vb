' Plays the caller of IxraVik: opens a database, makes a table with two rows, updates them by key
' and prints them (read straight from the SQLite file behind the SQL Server Compact stand-in).
Imports System.Data.SqlServerCe
Imports System.IO
Imports IxraVik
Imports Mono.Data.Sqlite

Module Program

    Sub Execute(ByVal sql As String)
        Using command As New SqlCeCommand With {.Connection = DB.DBFunc.MyConnection, .CommandText = sql}
            command.ExecuteNonQuery()
        End Using
    End Sub

    Sub Main()
        DB.DataDir = Path.Combine(Path.GetTempPath(), "IxraVikExample")
        Directory.CreateDirectory(DB.DataDir)
        SqliteConnection.CreateFile(Path.Combine(DB.DataDir, "albums.sdf"))
        Console.WriteLine("OpenMyConnection: " & DB.DBFunc.OpenMyConnection("Data Source=|DataDirectory|\albums.sdf"))
        Execute("CREATE TABLE [Albums] ([Title] NVARCHAR(100), [Artist] NVARCHAR(100), [Year] INT)")
        Execute("INSERT INTO [Albums] ([Title]) VALUES ('First'), ('Second')")
        Console.WriteLine("UpdateDataDB: " & DB.DBFunc.UpdateDataDB("Albums", "Artist", "O'Hara", "Title", "First"))
        Console.WriteLine("UpdateDataDBObject: " & DB.DBFunc.UpdateDataDBObject("Albums", "Year", 1999, "Title", "Second"))

        Using connection As New SqliteConnection("Data Source=" & Path.Combine(DB.DataDir, "albums.sdf"))
            connection.Open()
            Using reader As SqliteDataReader = New SqliteCommand("SELECT [Title], [Artist], [Year] FROM [Albums]", connection).ExecuteReader()
                While reader.Read()
                    Console.WriteLine("{0} | {1} | {2}", reader(0), reader(1), reader(2))
                End While
            End Using
        End Using
        DB.DBFunc.CloseMyConnection()
    End Sub
End Module
