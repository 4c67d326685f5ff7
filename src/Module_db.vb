Imports System.Data.SQLite
Imports System.IO
Imports System.Threading

Module Module_db
    Sub EraseDatabase()

        If My.Computer.FileSystem.FileExists(PathDatabase) Then
            ' A failed delete, such as on a locked file, is swallowed, so the caller gets no
            ' signal and the old file stays.
            Try
                My.Computer.FileSystem.DeleteFile(PathDatabase)
            Catch ex As Exception
            End Try

        End If

    End Sub


    Sub CreateDatabase()
        Dim AppPath As String = ""
        Try
            AppPath = Path.GetDirectoryName(System.Reflection.Assembly.GetEntryAssembly.Location())
            ' Copies only when the target is absent, so an existing database is never overwritten
            ' by the backup.
            If My.Computer.FileSystem.FileExists(PathDatabase) = False Then
                If My.Computer.FileSystem.FileExists(AppPath & "\remote_pc_bkp.db") Then
                    My.Computer.FileSystem.CopyFile(AppPath & "\remote_pc_bkp.db", PathDatabase)
                End If
            End If
        Catch ex As Exception
            GeraLog_err("ERROR na função: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Error: " & ex.Message)
        End Try
        ' Runs even when the copy failed, and ConectaSqlLite checks again whether the file exists.
        ConectaSqlLite()
    End Sub

    Sub ConectaSqlLite()
        Dim AppPath As String = ""
        AppPath = Path.GetDirectoryName(System.Reflection.Assembly.GetEntryAssembly.Location())
        Dim con As New SQLiteConnection
        Dim command As SQLiteCommand = Nothing
        ' When the file is missing, it retries the backup copy and tells the user with a message
        ' box.
        If My.Computer.FileSystem.FileExists(PathDatabase) = False Then
            Try
                If My.Computer.FileSystem.FileExists(AppPath & "\remote_pc_bkp.db") Then
                    My.Computer.FileSystem.CopyFile(AppPath & "\remote_pc_bkp.db", PathDatabase)
                End If
                MsgBox("Banco de dados não localizado!", MsgBoxStyle.Information, Title:="Remote Desktop PC")
                command = con.CreateCommand
                command.CommandText = "PRAGMA journal_mode = OFF"
                command.ExecuteNonQuery()
            Catch ex As Exception
                GeraLog_err("ERROR na função: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Error: " & ex.Message)
            Finally
                If IsNothing(con) = False Then
                    con.Close()
                End If
                If IsNothing(command) = False Then
                    command.Dispose()
                    command = Nothing
                End If
            End Try
        Else
            Try
                con.ConnectionString = "Data Source=" & PathDatabase & ";Version=3;DateTimeFormat=Ticks;"
                con.Open()
                command = con.CreateCommand
                command.CommandText = "PRAGMA journal_mode = OFF"
                command.ExecuteNonQuery()
            Catch ex As Exception
                GeraLog("ERROR na função: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Error: " & ex.Message)
            Finally
                If IsNothing(con) = False Then
                    con.Close()
                    con.Dispose()
                End If
                If IsNothing(command) = False Then
                    command.Dispose()
                    command = Nothing
                End If
            End Try
        End If
    End Sub

    Sub ChecaNovoCampo(Tabela As String, Coluna As String, Tipo As String)
        ' Adds the column only when it is absent, so this can be called on every start without
        ' duplicating columns.
        If IsColumnExists(Tabela, Coluna) = False Then
            Add_Sqlite_Column(Coluna, Tabela, Tipo)
        End If
    End Sub
    Private Function IsColumnExists(ByVal table As String, ByVal column As String) As Boolean
        Dim con As New SQLiteConnection
        Dim exists As Boolean = False
        Try
            con.ConnectionString = "Data Source=" & PathDatabase & ";Version=3;DateTimeFormat=Ticks;"
            con.Open()
            Using cmd As SQLiteCommand = con.CreateCommand
                ' table_info returns one row per column. The table name is wrapped in double
                ' quotes with inner quotes doubled, so my"tab becomes "my""tab". An unknown table
                ' returns no rows, which yields False.
                cmd.CommandText = String.Format("pragma table_info(""{0}"")", table.Replace("""", """"""))
                Dim reader As SQLiteDataReader = cmd.ExecuteReader
                While reader.Read
                    Dim columnName As String = reader("name").ToString
                    ' Comparison ignores case, matching how SQLite treats column names.
                    If columnName.ToLower = column.ToLower Then
                        exists = True
                        Exit While
                    End If
                End While
                reader.Close()
            End Using
        Catch ex As Exception
            GeraLog("ERROR na função: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Error: " & ex.Message)
        Finally
            Try
                If IsNothing(con) = False Then
                    con.Close()
                    con.Dispose()
                End If
            Catch ex As Exception
            End Try
        End Try
        ' Also returns False after any error, in which case ChecaNovoCampo goes on to try adding
        ' the column.
        Return exists
    End Function
    Sub Add_Sqlite_Column(Coluna As String, TAbela As String, Tipo As String)
        ' The en-US culture stays set on the calling thread after this method returns.
        System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("en-US")
        System.Threading.Thread.CurrentThread.CurrentUICulture = New System.Globalization.CultureInfo("en-US")
        Dim con As New SQLiteConnection
        Dim command As SQLiteCommand = Nothing
        Try
            con.ConnectionString = "Data Source=" & PathDatabase & ";Version=3;DateTimeFormat=Ticks;"
            con.Open()

            command = con.CreateCommand
            ' Tipo is inserted verbatim, so the caller must pass valid type text. For example, x,
            ' tb_logs and TEXT give ALTER TABLE "tb_logs" ADD COLUMN "x" TEXT default '0'.
            Dim SQL As String = "ALTER TABLE """ & TAbela.Replace("""", """""") & """ ADD COLUMN """ & Coluna.Replace("""", """""") & """ " & Tipo & " default '0'"
            command.CommandText = SQL

            command.ExecuteNonQuery()
        Catch ex As Exception
            GeraLog_err("ERROR na função: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Error: " & ex.Message)
        Finally
            If IsNothing(con) = False Then
                con.Close()
                con.Dispose()
            End If
            If IsNothing(command) = False Then
                command.Dispose()
                command = Nothing
            End If
        End Try
    End Sub

    Sub InsertLog(Acao As LogsAction, logs_desc As String, logs_Link As String, Logs_RemoteID As String, Logs_My_ID As String, Logs_time_minutes As String, logs_win_user_remote As String, logs_win_user_local As String)
        ' Trimmed so the stored and logged remote ID has no surrounding spaces.
        Logs_RemoteID = Logs_RemoteID.Trim
        GeraLog("InsertLog INI - Logs_My_ID: " & Logs_My_ID & " - Acao: " & Acao & " - logs_desc: " & logs_desc & " - logs_Link: " & logs_Link & " - Logs_RemoteID: " & Logs_RemoteID)
        System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("en-US")
        System.Threading.Thread.CurrentThread.CurrentUICulture = New System.Globalization.CultureInfo("en-US")
        Dim con As New SQLiteConnection
        Dim command As SQLiteCommand = Nothing
        Dim TDNow As Date = Date.Now
        ' Builds the timestamp as text with a four-digit year, zero-padded month and day, then
        ' 24-hour time. It is bound as a String, so the Ticks DateTimeFormat does not apply to it.
        Dim Dform As String = DateAndTime.Year(TDNow) & "-" & Format(DateAndTime.Month(TDNow), "00") & "-" & Format(DateAndTime.Day(TDNow), "00") & " " & TDNow.ToString("HH:mm:ss")

        ' When the database file is missing, no row is written and only the two GeraLog lines
        ' appear.
        If My.Computer.FileSystem.FileExists(PathDatabase) Then
            Try
                con.ConnectionString = "Data Source=" & PathDatabase & ";Version=3;DateTimeFormat=Ticks;"
                con.Open()

                command = con.CreateCommand
                Dim SQL As String = "insert into tb_logs (logs_action,logs_description_chat,
logs_date_created,logs_link_file,logs_remote_id,logs_user_id,logs_sector_id,logs_emp_id,logs_time_minutes,
logs_win_user_remote,logs_win_user_local,
logs_my_id) values (@acao, @desc, @date, @link, @remote, @user, @sector, @emp, @time, @wremote, @wlocal, @myid)"
                command.CommandText = SQL
                ' The enum is stored as the text of its integer value, so a member with value 3
                ' becomes "3".
                command.Parameters.AddWithValue("@acao", CStr(CInt(Acao)))
                ' If(x, "") turns Nothing into an empty string, so these columns receive "" rather
                ' than NULL.
                command.Parameters.AddWithValue("@desc", If(logs_desc, ""))
                command.Parameters.AddWithValue("@date", Dform)
                command.Parameters.AddWithValue("@link", If(logs_Link, ""))
                command.Parameters.AddWithValue("@remote", If(Logs_RemoteID, ""))
                ' Concatenating with "" likewise turns a Nothing user, sector or company value
                ' into an empty string.
                command.Parameters.AddWithValue("@user", User_user_id & "")
                command.Parameters.AddWithValue("@sector", User_sector_id & "")
                command.Parameters.AddWithValue("@emp", User_emp_id & "")
                command.Parameters.AddWithValue("@time", If(Logs_time_minutes, ""))
                command.Parameters.AddWithValue("@wremote", If(logs_win_user_remote, ""))
                command.Parameters.AddWithValue("@wlocal", If(logs_win_user_local, ""))
                command.Parameters.AddWithValue("@myid", If(Logs_My_ID, ""))
                command.ExecuteNonQuery()
            Catch ex As Exception
                GeraLog_err("ERROR na função: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Error: " & ex.Message)
            Finally
                If IsNothing(con) = False Then
                    con.Close()
                    con.Dispose()
                End If
                If IsNothing(command) = False Then
                    command.Dispose()
                    command = Nothing
                End If
            End Try
        End If
        GeraLog("InsertLog FIM")
    End Sub

End Module
