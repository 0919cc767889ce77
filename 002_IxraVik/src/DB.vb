' Runs DELETE and UPDATE commands against a SQL Server Compact database and reports each outcome
' as a string instead of throwing. DataDir keeps the AppDomain's "DataDirectory" value, and
' QuoteName brackets table and SET column names for both nested classes. DBExe owns one connection
' per instance, while DBFunc shares one static connection among all callers, so the DBFunc
' sequence is OpenMyConnection, then any number of updates, then CloseMyConnection. Each command
' with a WHERE clause builds it through DBFunc.ValidSelectStatement, which turns a column and a
' value into an equality test against a quoted literal. Success yields "ok" or an affected-row
' count, and failure yields the exception message, so callers must tell them apart by content.
Option Compare Text

Imports System
Imports Microsoft.VisualBasic
Imports System.Data
Imports System.Data.SqlServerCe



''' <summary>
''' Outer holder for the shared DataDir setting and the QuoteName helper; the nested classes reach
''' the private QuoteName because they are declared inside it.
''' </summary>
Public Class DB

    ''' <summary>
    ''' The value lives in the current AppDomain's data store, so a set here is seen by every later
    ''' reader in that AppDomain; ADO.NET substitutes it for a |DataDirectory| placeholder in
    ''' connection strings, so it must be set before such a connection is opened.
    ''' </summary>
    Public Shared Property DataDir() As String
        Get
            Return CStr(AppDomain.CurrentDomain.GetData("DataDirectory"))
        End Get
        Set(ByVal value As String)
            AppDomain.CurrentDomain.SetData("DataDirectory", value)
        End Set
    End Property

    ''' <summary>
    ''' Wraps a name in square brackets and doubles every closing bracket so the name cannot end the
    ''' identifier early, for example "Order]s" becomes "[Order]]s]"; WHERE column names do not pass
    ''' through here.
    ''' </summary>
    Private Shared Function QuoteName(ByVal name As String) As String
        Return "[" & Replace(name, "]", "]]") & "]"
    End Function

    ''' <summary>
    ''' Each instance owns its own connection, separate from DBFunc's shared one, and every member
    ''' is private, so the methods act only from within this class.
    ''' </summary>
    Public Class DBExe

        ''' <summary>
        ''' Starts closed with no connection string; the open helpers assign the string before
        ''' opening.
        ''' </summary>
        Dim MyConnection As New SqlCeConnection

        ' passing the Connection String to database
        '--------------------------------------------------------------
        Private Function OpenMyConnection(ByVal MyConnectionString As String) As String
            OpenMyConnection = "ok"
            Try
                MyConnection.ConnectionString = MyConnectionString
                MyConnection.Open()
            Catch ex As Exception
                OpenMyConnection = ex.Message
            End Try
        End Function

        ''' <summary>
        ''' Unlike OpenMyConnection, an open connection is left as it is and "ok" is returned, so
        ''' this can be called before every command; in that case the passed string is ignored.
        ''' </summary>
        Private Function OpenMyConnectionOnDemand(ByVal MyConnectionString As String) As String
            OpenMyConnectionOnDemand = "ok"
            Try
                ' The string can be set only on a closed connection.
                If MyConnection.State <> ConnectionState.Open Then MyConnection.ConnectionString = MyConnectionString

                If MyConnection.State = ConnectionState.Open Then
                    Exit Function
                End If

                If MyConnection.State <> ConnectionState.Open Then
                    MyConnection.Open()
                End If
            Catch ex As Exception
                OpenMyConnectionOnDemand = ex.Message
            End Try
        End Function


        ' Closes MyConnection
        '--------------------------------------------------------------
        Private Function CloseMyConnection() As Boolean
            On Error Resume Next
            MyConnection.Close()
        End Function

        ' Deletes all records from a table. Accepts:
        ' 1. TableName - Name of table where data should be deleted.
        '--------------------------------------------------------------
        Private Function DeleteTable(ByVal TableName As String, ByVal UseOpenedConnection As Boolean) As String

            Dim MyCommand As New SqlCeCommand

            Try
                ' Assigning objects now
                MyCommand.Connection = MyConnection
                MyCommand.CommandType = CommandType.Text
                ' There is no WHERE clause, so every row of the bracketed table is removed.
                MyCommand.CommandText = "DELETE FROM " & QuoteName(TableName)

                ' Execute Delete Command
                MyCommand.ExecuteNonQuery()
                DeleteTable = "ok"

            Catch ex As Exception
                DeleteTable = ex.Message()
            End Try
            ' Dispose sits after the Try block, so the command is released both after success and
            ' after a caught error.
            MyCommand.Dispose()
        End Function

        ''' <summary>
        ''' Trace: with the connection Closed, the string is set, the connection opened, the delete
        ''' run and the connection closed again; with it already Open, the passed string is ignored
        ''' and the existing connection is used and then closed. In any other state no open is
        ''' attempted, and the delete's error message is returned.
        ''' </summary>
        Private Function DeleteTable(ByVal TableName As String, ByVal MyConnectionString As String) As String
            Dim bOpenRes As String = "ok"
            Try
                ' The string is set and the connection opened only when Closed, but it is closed
                ' after the delete in every case, including after an error.
                If MyConnection.State = ConnectionState.Closed Then
                    MyConnection.ConnectionString = MyConnectionString
                    MyConnection.Open()
                End If
                ' The inner call catches its own errors and returns the message, so this Catch
                ' mostly sees failures from setting the string or opening.
                bOpenRes = DeleteTable(TableName, True)
            Catch ex As Exception
                bOpenRes = ex.Message
            End Try
            MyConnection.Close()
            Return bOpenRes
        End Function

        ''' <summary>
        ''' Returns the affected-row count as text, "0" when nothing matched, or the exception
        ''' message. Example: TableName "Users", KolumnName "Name", QueryToDel "O'Brien" gives
        ''' DELETE FROM [Users] Where Name = 'O''Brien'.
        ''' </summary>
        Private Function DeleteFromTable(ByVal TableName As String, ByVal KolumnName As String, ByVal QueryToDel As String) As String

            Dim MyCommand As New SqlCeCommand
            Dim RowsNumber As Integer

            Try
                ' Assigning objects now
                MyCommand.Connection = MyConnection
                MyCommand.CommandType = CommandType.Text

                ' Building CommandText string
                Dim WhereToDel As String
                ' The column name goes into the clause as given, without brackets, so it must
                ' already be valid SQL as it stands.
                WhereToDel = DBFunc.ValidSelectStatement(KolumnName, QueryToDel)
                MyCommand.CommandText = "DELETE FROM " & QuoteName(TableName) & " Where " & WhereToDel

                ' Execute Delete Command
                RowsNumber = MyCommand.ExecuteNonQuery()
                DeleteFromTable = CStr(RowsNumber)

            Catch ex As Exception
                RowsNumber = -1
                DeleteFromTable = ex.Message()
            End Try
            MyCommand.Dispose()

        End Function

        ''' <summary>
        ''' Both equality tests are joined with AND, so a row is deleted only when both columns
        ''' match; for example ("Items","Kind","A","Shelf","3") deletes rows where Kind = 'A' AND
        ''' Shelf = '3'.
        ''' </summary>
        Private Function DeleteFromTableTwo(ByVal TableName As String, ByVal KolumnName1 As String, ByVal QueryToDel1 As String, _
        ByVal KolumnName2 As String, ByVal QueryToDel2 As String) As String

            Dim MyCommand As New SqlCeCommand
            Dim RowsNumber As Integer

            Try
                ' Assigning objects now
                MyCommand.Connection = MyConnection
                MyCommand.CommandType = CommandType.Text

                ' Building CommandText string
                Dim WhereToDel1 As String
                WhereToDel1 = DBFunc.ValidSelectStatement(KolumnName1, QueryToDel1)
                Dim WhereToDel2 As String
                WhereToDel2 = DBFunc.ValidSelectStatement(KolumnName2, QueryToDel2)
                MyCommand.CommandText = "DELETE FROM " & QuoteName(TableName) & " Where " & WhereToDel1 & " AND " & WhereToDel2

                ' Execute Delete Command
                RowsNumber = MyCommand.ExecuteNonQuery()
                DeleteFromTableTwo = CStr(RowsNumber)

            Catch ex As Exception
                RowsNumber = -1
                DeleteFromTableTwo = ex.Message()
            End Try
            MyCommand.Dispose()

        End Function

        ''' <summary>
        ''' Same as the two-column version with a third AND condition; all three columns must match
        ''' for a row to be removed.
        ''' </summary>
        Private Function DeleteFromTableThree(ByVal TableName As String, ByVal KolumnName1 As String, ByVal QueryToDel1 As String, _
        ByVal KolumnName2 As String, ByVal QueryToDel2 As String, _
        ByVal KolumnName3 As String, ByVal QueryToDel3 As String) As String

            Dim MyCommand As New SqlCeCommand
            Dim RowsNumber As Integer

            Try
                ' Assigning objects now
                MyCommand.Connection = MyConnection
                MyCommand.CommandType = CommandType.Text

                ' Building CommandText string
                Dim WhereToDel1 As String
                WhereToDel1 = DBFunc.ValidSelectStatement(KolumnName1, QueryToDel1)
                Dim WhereToDel2 As String
                WhereToDel2 = DBFunc.ValidSelectStatement(KolumnName2, QueryToDel2)
                Dim WhereToDel3 As String
                WhereToDel3 = DBFunc.ValidSelectStatement(KolumnName3, QueryToDel3)
                MyCommand.CommandText = "DELETE FROM " & QuoteName(TableName) & " Where " & WhereToDel1 & " AND " & WhereToDel2 & " AND " & WhereToDel3

                ' Execute Delete Command
                RowsNumber = MyCommand.ExecuteNonQuery()
                DeleteFromTableThree = CStr(RowsNumber)

            Catch ex As Exception
                RowsNumber = -1
                DeleteFromTableThree = ex.Message()
            End Try
            MyCommand.Dispose()

        End Function

        ''' <summary>
        ''' The new value is always written as a quoted string literal, whatever the column's type,
        ''' so the database engine must convert it; for example "It's" is sent as 'It''s'. The row
        ''' count or the error message is returned.
        ''' </summary>
        Private Function UpdateDataDB(ByVal tablica As String, ByVal kolumn As String, ByVal dane As String, ByVal wherekolumn As String, ByVal existdanetocheck As String) As String

            Dim MyCommand As New SqlCeCommand
            Dim RowsNumber As Integer

            Try
                ' Assigning objects now
                MyCommand.Connection = MyConnection
                MyCommand.CommandType = CommandType.Text

                ' Doubling each single quote keeps it inside the literal; the InStr check only
                ' skips Replace when there is no quote.
                If InStr(dane, "'") > 0 Then
                    dane = dane.Replace("'", "''")
                End If

                ' Building CommandText string
                MyCommand.CommandText = "UPDATE " & QuoteName(tablica) & " SET " & QuoteName(kolumn) & " = '" & dane & "' WHERE " & _
                                         DBFunc.ValidSelectStatement(wherekolumn, existdanetocheck)

                ' ExecuteNonQuery returns the number of rows matched by the WHERE clause, which
                ' becomes the text result.
                RowsNumber = MyCommand.ExecuteNonQuery()
                UpdateDataDB = CStr(RowsNumber)

            Catch ex As Exception
                RowsNumber = -1
                UpdateDataDB = ex.Message()
            End Try
            MyCommand.Dispose()

        End Function

    End Class


    ''' <summary>
    ''' All members are Shared and work on one static connection, so any caller's open or close
    ''' affects every other caller.
    ''' </summary>
    Public Class DBFunc


        ''' <summary>
        ''' Opened by OpenMyConnection and left open between update calls until CloseMyConnection;
        ''' if it is not open, each update fails inside ExecuteNonQuery and returns the exception
        ''' message.
        ''' </summary>
        Public Shared MyConnection As New SqlCeConnection


        ''' <summary>
        ''' Check the correction
        ''' </summary>
        Public Shared Function ValidSelectStatement(ByVal Prefix As String, ByVal QueryToCheck As String) As String
            ' This text is the result only if an error is skipped by On Error Resume Next before
            ' the final assignment.
            ValidSelectStatement = "The argument is invalid."

            On Error Resume Next

            If InStr(QueryToCheck, "'") > 0 Then
                QueryToCheck = QueryToCheck.Replace("'", "''")
            End If


            ' Prefix is inserted unbracketed and the value always as a string literal, so the
            ' comparison relies on the engine converting the literal to the column's type.
            ValidSelectStatement = Prefix & " = '" & QueryToCheck & "'"

        End Function

        ''' <summary>
        ''' Requires both WHERE conditions to hold; the value is embedded as a quoted literal like
        ''' in UpdateDataDB, and the result is the row count or the error message.
        ''' </summary>
        Public Shared Function UpdateDataDBTwo(ByVal tablica As String, ByVal kolumn As String, ByVal dane As String, ByVal wherekolumn As String, ByVal existdanetocheck As String, ByVal wherekolumn2 As String, ByVal existdanetocheck2 As String) As String

            Dim MyCommand As New SqlCeCommand
            Dim RowsNumber As Integer

            Try
                ' Assigning objects now
                MyCommand.Connection = MyConnection
                MyCommand.CommandType = CommandType.Text

                If InStr(dane, "'") > 0 Then
                    dane = dane.Replace("'", "''")
                End If

                ' Building CommandText string
                MyCommand.CommandText = "UPDATE " & QuoteName(tablica) & " SET " & QuoteName(kolumn) & " = '" & dane & "' WHERE " & _
                                         ValidSelectStatement(wherekolumn, existdanetocheck) & " AND " & _
                                         ValidSelectStatement(wherekolumn2, existdanetocheck2)

                RowsNumber = MyCommand.ExecuteNonQuery()
                UpdateDataDBTwo = CStr(RowsNumber)

            Catch ex As Exception
                UpdateDataDBTwo = ex.Message()
            End Try
            MyCommand.Dispose()
        End Function
        ''' <summary>
        ''' Behaves like the DBExe version but runs on the shared connection and leaves it open
        ''' afterwards.
        ''' </summary>
        Public Shared Function UpdateDataDB(ByVal tablica As String, ByVal kolumn As String, ByVal dane As String, ByVal wherekolumn As String, ByVal existdanetocheck As String) As String

            Dim MyCommand As New SqlCeCommand
            Dim RowsNumber As Integer

            Try
                ' Assigning objects now
                MyCommand.Connection = MyConnection
                MyCommand.CommandType = CommandType.Text

                If InStr(dane, "'") > 0 Then
                    dane = dane.Replace("'", "''")
                End If

                ' Building CommandText string
                MyCommand.CommandText = "UPDATE " & QuoteName(tablica) & " SET " & QuoteName(kolumn) & " = '" & dane & "' WHERE " & _
                                         ValidSelectStatement(wherekolumn, existdanetocheck)

                RowsNumber = MyCommand.ExecuteNonQuery()
                UpdateDataDB = CStr(RowsNumber)

            Catch ex As Exception
                UpdateDataDB = ex.Message()
            End Try
            MyCommand.Dispose()
        End Function
        Public Shared Function UpdateDataDBObject(ByVal tablica As String, _
                                                ByVal kolumn As String, _
                                                ByVal dane As Date, _
                                                ByVal wherekolumn As String, _
                                                ByVal existdanetocheck As String) As String

            Dim MyCommand As New SqlCeCommand
            Dim RowsNumber As Integer

            Try
                ' Assigning objects now
                MyCommand.Connection = MyConnection
                MyCommand.CommandType = CommandType.Text

                ' Building CommandText string
                MyCommand.CommandText = "UPDATE " & QuoteName(tablica) & " SET " & QuoteName(kolumn) & " = @Dane WHERE " & _
                                         ValidSelectStatement(wherekolumn, existdanetocheck)

                'adding parameters
                MyCommand.Parameters.Add("@Dane", SqlDbType.DateTime)
                ' The parameter name must match the @Dane placeholder in the command text, or
                ' execution fails and the message is returned.
                MyCommand.Parameters("@Dane").Value = dane

                RowsNumber = MyCommand.ExecuteNonQuery()
                UpdateDataDBObject = CStr(RowsNumber)

            Catch ex As Exception

                UpdateDataDBObject = ex.Message

            End Try
            MyCommand.Dispose()

        End Function

        ''' <summary>
        ''' A Boolean is sent as a Bit parameter, so True is stored as 1 and False as 0.
        ''' </summary>
        Public Shared Function UpdateDataDBObject(ByVal tablica As String, _
                                        ByVal kolumn As String, _
                                        ByVal dane As Boolean, _
                                        ByVal wherekolumn As String, _
                                        ByVal existdanetocheck As String) As String

            Dim MyCommand As New SqlCeCommand
            Dim RowsNumber As Integer

            Try
                ' Assigning objects now
                MyCommand.Connection = MyConnection
                MyCommand.CommandType = CommandType.Text

                ' Building CommandText string
                MyCommand.CommandText = "UPDATE " & QuoteName(tablica) & " SET " & QuoteName(kolumn) & " = @Dane WHERE " & _
                                         ValidSelectStatement(wherekolumn, existdanetocheck)

                'adding parameters
                MyCommand.Parameters.Add("@Dane", SqlDbType.Bit)
                MyCommand.Parameters("@Dane").Value = dane

                RowsNumber = MyCommand.ExecuteNonQuery()
                UpdateDataDBObject = CStr(RowsNumber)

            Catch ex As Exception

                UpdateDataDBObject = ex.Message

            End Try
            MyCommand.Dispose()

        End Function
        ''' <summary>
        ''' A Short is sent as SmallInt, which covers the same range as the .NET Int16.
        ''' </summary>
        Public Shared Function UpdateDataDBObject(ByVal tablica As String, _
                                                ByVal kolumn As String, _
                                                ByVal dane As Short, _
                                                ByVal wherekolumn As String, _
                                                ByVal existdanetocheck As String) As String

            Dim MyCommand As New SqlCeCommand
            Dim RowsNumber As Integer

            Try
                ' Assigning objects now
                MyCommand.Connection = MyConnection
                MyCommand.CommandType = CommandType.Text

                ' Building CommandText string
                MyCommand.CommandText = "UPDATE " & QuoteName(tablica) & " SET " & QuoteName(kolumn) & " = @Dane WHERE " & _
                                         ValidSelectStatement(wherekolumn, existdanetocheck)

                'adding parameters
                MyCommand.Parameters.Add("@Dane", SqlDbType.SmallInt)
                MyCommand.Parameters("@Dane").Value = dane

                RowsNumber = MyCommand.ExecuteNonQuery()
                UpdateDataDBObject = CStr(RowsNumber)

            Catch ex As Exception

                UpdateDataDBObject = ex.Message

            End Try
            MyCommand.Dispose()

        End Function
        ''' <summary>
        ''' A Byte is sent as TinyInt; both cover 0 to 255, so every value fits.
        ''' </summary>
        Public Shared Function UpdateDataDBObject(ByVal tablica As String, _
                ByVal kolumn As String, _
                ByVal dane As Byte, _
                ByVal wherekolumn As String, _
                ByVal existdanetocheck As String) As String

            Dim MyCommand As New SqlCeCommand
            Dim RowsNumber As Integer

            Try
                ' Assigning objects now
                MyCommand.Connection = MyConnection
                MyCommand.CommandType = CommandType.Text

                ' Building CommandText string
                MyCommand.CommandText = "UPDATE " & QuoteName(tablica) & " SET " & QuoteName(kolumn) & " = @Dane WHERE " & _
                                         ValidSelectStatement(wherekolumn, existdanetocheck)

                'adding parameters
                MyCommand.Parameters.Add("@Dane", SqlDbType.TinyInt)
                MyCommand.Parameters("@Dane").Value = dane

                RowsNumber = MyCommand.ExecuteNonQuery()
                UpdateDataDBObject = CStr(RowsNumber)

            Catch ex As Exception

                UpdateDataDBObject = ex.Message

            End Try
            MyCommand.Dispose()

        End Function
        ''' <summary>
        ''' An Integer is sent as Int, matching the 32-bit range.
        ''' </summary>
        Public Shared Function UpdateDataDBObject(ByVal tablica As String, _
                                        ByVal kolumn As String, _
                                        ByVal dane As Integer, _
                                        ByVal wherekolumn As String, _
                                        ByVal existdanetocheck As String) As String

            Dim MyCommand As New SqlCeCommand
            Dim RowsNumber As Integer

            Try
                ' Assigning objects now
                MyCommand.Connection = MyConnection
                MyCommand.CommandType = CommandType.Text

                ' Building CommandText string
                MyCommand.CommandText = "UPDATE " & QuoteName(tablica) & " SET " & QuoteName(kolumn) & " = @Dane WHERE " & _
                                         ValidSelectStatement(wherekolumn, existdanetocheck)

                'adding parameters
                MyCommand.Parameters.Add("@Dane", SqlDbType.Int)
                MyCommand.Parameters("@Dane").Value = dane

                RowsNumber = MyCommand.ExecuteNonQuery()
                UpdateDataDBObject = CStr(RowsNumber)

            Catch ex As Exception

                UpdateDataDBObject = ex.Message

            End Try
            MyCommand.Dispose()

        End Function
        ''' <summary>
        ''' A Decimal is sent as a Money parameter, so the column is expected to be of the Money
        ''' type.
        ''' </summary>
        Public Shared Function UpdateDataDBObject(ByVal tablica As String, _
                                ByVal kolumn As String, _
                                ByVal dane As Decimal, _
                                ByVal wherekolumn As String, _
                                ByVal existdanetocheck As String) As String

            Dim MyCommand As New SqlCeCommand
            Dim RowsNumber As Integer

            Try
                ' Assigning objects now
                MyCommand.Connection = MyConnection
                MyCommand.CommandType = CommandType.Text

                ' Building CommandText string
                MyCommand.CommandText = "UPDATE " & QuoteName(tablica) & " SET " & QuoteName(kolumn) & " = @Dane WHERE " & _
                                         ValidSelectStatement(wherekolumn, existdanetocheck)

                'adding parameters
                MyCommand.Parameters.Add("@Dane", SqlDbType.Money)
                MyCommand.Parameters("@Dane").Value = dane

                RowsNumber = MyCommand.ExecuteNonQuery()
                UpdateDataDBObject = CStr(RowsNumber)

            Catch ex As Exception

                UpdateDataDBObject = ex.Message

            End Try
            MyCommand.Dispose()

        End Function
        ''' <summary>
        ''' A Long is sent as BigInt, matching the 64-bit range.
        ''' </summary>
        Public Shared Function UpdateDataDBObject(ByVal tablica As String, _
                                ByVal kolumn As String, _
                                ByVal dane As Long, _
                                ByVal wherekolumn As String, _
                                ByVal existdanetocheck As String) As String

            Dim MyCommand As New SqlCeCommand
            Dim RowsNumber As Integer

            Try
                ' Assigning objects now
                MyCommand.Connection = MyConnection
                MyCommand.CommandType = CommandType.Text

                ' Building CommandText string
                MyCommand.CommandText = "UPDATE " & QuoteName(tablica) & " SET " & QuoteName(kolumn) & " = @Dane WHERE " & _
                                         ValidSelectStatement(wherekolumn, existdanetocheck)

                'adding parameters
                MyCommand.Parameters.Add("@Dane", SqlDbType.BigInt)
                MyCommand.Parameters("@Dane").Value = dane

                RowsNumber = MyCommand.ExecuteNonQuery()
                UpdateDataDBObject = CStr(RowsNumber)

            Catch ex As Exception

                UpdateDataDBObject = ex.Message

            End Try
            MyCommand.Dispose()

        End Function
        ''' <summary>
        ''' A byte array is sent as VarBinary here, while UpdateDataDBImages sends the same kind of
        ''' array as Image; the overload to call depends on the target column's type.
        ''' </summary>
        Public Shared Function UpdateDataDBObject(ByVal tablica As String, _
                                        ByVal kolumn As String, _
                                        ByVal dane() As Byte, _
                                        ByVal wherekolumn As String, _
                                        ByVal existdanetocheck As String) As String

            Dim MyCommand As New SqlCeCommand
            Dim RowsNumber As Integer

            Try
                ' Assigning objects now
                MyCommand.Connection = MyConnection
                MyCommand.CommandType = CommandType.Text

                ' Building CommandText string
                MyCommand.CommandText = "UPDATE " & QuoteName(tablica) & " SET " & QuoteName(kolumn) & " = @Dane WHERE " & _
                                         ValidSelectStatement(wherekolumn, existdanetocheck)

                'adding parameters
                MyCommand.Parameters.Add("@Dane", SqlDbType.VarBinary)
                MyCommand.Parameters("@Dane").Value = dane

                RowsNumber = MyCommand.ExecuteNonQuery()
                UpdateDataDBObject = CStr(RowsNumber)

            Catch ex As Exception

                UpdateDataDBObject = ex.Message

            End Try
            MyCommand.Dispose()

        End Function

        ''' <summary>
        ''' Matches the Byte() overload of UpdateDataDBObject except that the parameter type is
        ''' Image, which suits image-typed columns.
        ''' </summary>
        Public Shared Function UpdateDataDBImages(ByVal tablica As String, ByVal kolumn As String, ByVal Images() As Byte, ByVal wherekolumn As String, ByVal existdanetocheck As String) As String

            Dim MyCommand As New SqlCeCommand
            Dim RowsNumber As Integer

            Try
                ' Assigning objects now
                MyCommand.Connection = MyConnection
                MyCommand.CommandType = CommandType.Text

                ' Building CommandText string
                MyCommand.CommandText = "UPDATE " & QuoteName(tablica) & " SET " & QuoteName(kolumn) & " = @Dane WHERE " & _
                                         ValidSelectStatement(wherekolumn, existdanetocheck)

                MyCommand.Parameters.Add("@Dane", SqlDbType.Image)
                MyCommand.Parameters("@Dane").Value = Images

                RowsNumber = MyCommand.ExecuteNonQuery()
                UpdateDataDBImages = CStr(RowsNumber)

            Catch ex As Exception
                RowsNumber = -1
                UpdateDataDBImages = ex.Message()
            End Try
            MyCommand.Dispose()

        End Function

        ''' <summary>
        ''' Possible results are "ok", "notopen" or the exception message. Trace: a first call sets
        ''' the string and opens; a second call throws when setting the string on the open
        ''' connection, the Catch sees the state Open and reports "ok", and the old string stays in
        ''' effect.
        ''' </summary>
        Public Shared Function OpenMyConnection(ByVal MyConnectionString As String) As String
            OpenMyConnection = "ok"
            Try
                MyConnection.ConnectionString = MyConnectionString
                MyConnection.Open()

            Catch ex As Exception

                ' This branch turns an error into success when the connection is open anyway, for
                ' example when the error came from changing the string of a connection that was
                ' already open.
                If MyConnection.State = ConnectionState.Open Then
                    OpenMyConnection = "ok"
                Else
                    OpenMyConnection = ex.Message
                End If

            Finally

                ' This check runs after both the success path and the Catch path, so it also
                ' covers an Open call that returned without error yet left the connection closed.
                If MyConnection.State <> ConnectionState.Open And OpenMyConnection = "ok" Then
                    ' A connection that is not open although no error was reported ends as
                    ' "notopen"; a failed open keeps the exception's message for the caller.
                    OpenMyConnection = "notopen"
                End If

            End Try

        End Function

        ' Closes MyConnection
        '--------------------------------------------------------------
        Public Shared Function CloseMyConnection() As Boolean
            ' Errors from Close are skipped and no result is assigned, so this returns False;
            ' after it the shared connection can be reopened with OpenMyConnection and a new
            ' string.
            On Error Resume Next
            MyConnection.Close()
        End Function

    End Class

End Class
