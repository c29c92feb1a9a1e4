' Gathers SQL Server diagnostic data and saves it to a file. PopulateSql fills two dictionaries
' that map a result name to its query text. GetInstanceData runs each instance query on the shared
' connection con and stores each returned table in dbResults under "(instance)". SaveToFile
' serializes dbResults to a file named from OrderId and then shows the send dialog. The query
' helpers use con when no connection is passed, and they report errors in a message box instead of
' throwing, so PopulateSql must run before GetInstanceData.
Imports System.Data.SqlClient

Module Module1
    ''' <summary>
    ''' Shared connection that every query helper uses when the caller passes none.
    ''' </summary>
    Public con As SqlConnection
    ''' <summary>
    ''' Each key is the name under which that query's result table is stored, so keys must be unique
    ''' within a dictionary.
    ''' </summary>
    Public dbSql, instanceSql As Dictionary(Of String, String)
    Public instanceResults As Dictionary(Of String, DataTable)
    ''' <summary>
    ''' The outer key names a scope, and only "(instance)" is filled here. The inner key is the
    ''' query name taken from instanceSql.
    ''' </summary>
    Public dbResults As Dictionary(Of String, Dictionary(Of String, DataTable))
    Public checkedDatabases As List(Of String)
    ''' <summary>
    ''' Used only to build the export file name, with any "#" removed.
    ''' </summary>
    Public OrderId As String

    ''' <summary>
    ''' Builds both dictionaries from new, so calling it again replaces every query rather than
    ''' adding duplicates, which Add would reject.
    ''' </summary>
    Public Sub PopulateSql()
        instanceSql = New Dictionary(Of String, String)

        ''''''''''''''''''''''''''''''
        'INSTANCE INFO
        ''''''''''''''''''''''''''''''

        instanceSql.Add("instance_info", "select @@servername as ServerName, @@version as Version, SERVERPROPERTY('Edition') as Edition, SERVERPROPERTY('ProductVersion') as ProductVersion")
        instanceSql.Add("dm_os_sys_info", "select * from sys.dm_os_sys_info")
        instanceSql.Add("dm_os_performance_counters", "select * from sys.dm_os_performance_counters")
        ' DBCC TRACESTATUS output cannot be selected directly, so INSERT...EXEC captures it in a
        ' temp table that is read and dropped in the same batch. The temp table's four columns
        ' must match the DBCC output.
        instanceSql.Add("trace_flags", "create table #temp (TraceFlag int, status int, global int, session int)" & vbNewLine & _
                        "insert into #temp" & vbNewLine & _
                        "exec ('DBCC TRACESTATUS (-1)')" & vbNewLine & _
                        "select * from #temp" & vbNewLine & _
                        "drop table #temp" & vbNewLine)

        ' Searches the current error log (0) of type SQL Server (1) for lines that contain
        ' "Manufacturer".
        instanceSql.Add("manufacturer", "EXEC xp_readerrorlog 0, 1, N'Manufacturer';  ")
        ' Reads the processor name of the server host from the registry entry for the first CPU.
        instanceSql.Add("processor", "EXEC xp_instance_regread N'HKEY_LOCAL_MACHINE', N'HARDWARE\DESCRIPTION\System\CentralProcessor\0', N'ProcessorNameString'")
        instanceSql.Add("configurations", "SELECT name, value, value_in_use, minimum, maximum, [description], is_dynamic, is_advanced" & vbNewLine & _
                        "FROM sys.configurations WITH (NOLOCK)" & vbNewLine & _
                        "ORDER BY name OPTION (RECOMPILE)" & vbNewLine)
        instanceSql.Add("databases", "select * from sys.databases")

        ' size and growth are counted in 8 KB pages, so dividing by 128 gives MB; for example,
        ' 12800 pages becomes 100 MB. When is_percent_growth is 1, growth is a percentage, so the
        ' Growth in MB column means nothing for those rows.
        instanceSql.Add("master_files", "SELECT DB_NAME([database_id]) AS [Database Name], " & vbNewLine & _
                        "       [file_id], name, physical_name, type_desc, state_desc," & vbNewLine & _
                        vbTab & "   is_percent_growth, growth," & vbNewLine & _
                        vbTab & "   CONVERT(bigint, growth/128.0) AS [Growth in MB], " & vbNewLine & _
                        "       CONVERT(bigint, size/128.0) AS [Total Size in MB]" & vbNewLine & _
                        "FROM sys.master_files WITH (NOLOCK)" & vbNewLine & _
                        "WHERE [database_id] > 4 " & vbNewLine & _
                        "AND [database_id] <> 32767" & vbNewLine & _
                        "OR [database_id] = 2" & vbNewLine & _
                        "ORDER BY DB_NAME([database_id]) OPTION (RECOMPILE);" & vbNewLine)

        ' Statement offsets are byte positions in nvarchar text, so /2 turns them into characters
        ' and +1 makes them 1-based for SUBSTRING. For example, start 100 and end 200 give
        ' SUBSTRING(text, 51, 51). An end of -1 means the statement runs to the end of the batch.
        ' Elapsed times are in microseconds and are integer-divided down to whole seconds.
        instanceSql.Add("top_queries", "SELECT TOP 20 SUBSTRING(qt.TEXT, (qs.statement_start_offset/2)+1," & vbNewLine & _
                        "((CASE qs.statement_end_offset" & vbNewLine & _
                        "WHEN -1 THEN DATALENGTH(qt.TEXT)" & vbNewLine & _
                        "ELSE qs.statement_end_offset" & vbNewLine & _
                        "END - qs.statement_start_offset)/2)+1)," & vbNewLine & _
                        "qs.execution_count," & vbNewLine & _
                        "qs.total_logical_reads, qs.last_logical_reads," & vbNewLine & _
                        "qs.total_logical_writes, qs.last_logical_writes," & vbNewLine & _
                        "qs.total_worker_time," & vbNewLine & _
                        "qs.last_worker_time," & vbNewLine & _
                        "qs.total_elapsed_time/1000000 total_elapsed_time_in_S," & vbNewLine & _
                        "qs.last_elapsed_time/1000000 last_elapsed_time_in_S," & vbNewLine & _
                        "qs.last_execution_time," & vbNewLine & _
                        "qp.query_plan" & vbNewLine & _
                        "FROM sys.dm_exec_query_stats qs" & vbNewLine & _
                        "CROSS APPLY sys.dm_exec_sql_text(qs.sql_handle) qt" & vbNewLine & _
                        "CROSS APPLY sys.dm_exec_query_plan(qs.plan_handle) qp" & vbNewLine & _
                        "ORDER BY qs.total_logical_reads DESC -- logical reads" & vbNewLine & _
                        "-- ORDER BY qs.total_logical_writes DESC -- logical writes" & vbNewLine & _
                        "-- ORDER BY qs.total_worker_time DESC -- CPU time" & vbNewLine)
        ' improvement_measure is cost × impact fraction × (seeks + scans); cost 2, impact 50 and
        ' 10 seeks give 2 × 0.5 × 10 = 10. The ORDER BY leaves out the /100, which scales every
        ' row equally and keeps the same order. Generated index names use both handles plus up to
        ' 32 characters of the table name.
        instanceSql.Add("missing_indexes", "SELECT" & vbNewLine & _
                        "  migs.avg_total_user_cost * (migs.avg_user_impact / 100.0) * (migs.user_seeks + migs.user_scans) AS improvement_measure," & vbNewLine & _
                        "  'CREATE INDEX [missing_index_' + CONVERT (varchar, mig.index_group_handle) + '_' + CONVERT (varchar, mid.index_handle)" & vbNewLine & _
                        "  + '_' + LEFT (PARSENAME(mid.statement, 1), 32) + ']'" & vbNewLine & _
                        "  + ' ON ' + mid.statement" & vbNewLine & _
                        "  + ' (' + ISNULL (mid.equality_columns,'')" & vbNewLine & _
                        "    + CASE WHEN mid.equality_columns IS NOT NULL AND mid.inequality_columns IS NOT NULL THEN ',' ELSE '' END" & vbNewLine & _
                        "    + ISNULL (mid.inequality_columns, '')" & vbNewLine & _
                        "  + ')'" & vbNewLine & _
                        "  + ISNULL (' INCLUDE (' + mid.included_columns + ')', '') AS create_index_statement," & vbNewLine & _
                        vbNewLine & _
                        "  'DROP INDEX [missing_index_' + CONVERT (varchar, mig.index_group_handle) + '_' + CONVERT (varchar, mid.index_handle)" & vbNewLine & _
                        "  + '_' + LEFT (PARSENAME(mid.statement, 1), 32) + ']'" & vbNewLine & _
                        "  + ' ON ' + mid.statement AS drop_index_statement," & vbNewLine & _
                        "  migs.*, mid.database_id, mid.[object_id], db_name(database_id) as DatabaseName, LEFT (PARSENAME(mid.statement, 1), 32) as TableName, mid.*" & vbNewLine & _
                        "FROM sys.dm_db_missing_index_groups mig" & vbNewLine & _
                        "INNER JOIN sys.dm_db_missing_index_group_stats migs ON migs.group_handle = mig.index_group_handle" & vbNewLine & _
                        "INNER JOIN sys.dm_db_missing_index_details mid ON mig.index_handle = mid.index_handle" & vbNewLine & _
                        "--WHERE migs.avg_total_user_cost * (migs.avg_user_impact / 100.0) * (migs.user_seeks + migs.user_scans) > 10" & vbNewLine & _
                        "ORDER BY migs.avg_total_user_cost * migs.avg_user_impact * (migs.user_seeks + migs.user_scans) DESC" & vbNewLine)
        ' Leaves out benign wait types and gives each remaining type its share of total wait time.
        ' The self-join on RowNum builds a running total, and HAVING keeps a row only while the
        ' share before it is under 95. For shares 60, 30, 8 and 2, row 3 gives 98 − 8 = 90 and
        ' stays, while row 4 gives 100 − 2 = 98 and is cut. Averages are safe because WaitCount is
        ' always above 0.
        instanceSql.Add("waits", "WITH [Waits] AS" & vbNewLine & _
                        "    (SELECT" & vbNewLine & _
                        "        [wait_type]," & vbNewLine & _
                        "        [wait_time_ms] / 1000.0 AS [WaitS]," & vbNewLine & _
                        "        ([wait_time_ms] - [signal_wait_time_ms]) / 1000.0 AS [ResourceS]," & vbNewLine & _
                        "        [signal_wait_time_ms] / 1000.0 AS [SignalS]," & vbNewLine & _
                        "        [waiting_tasks_count] AS [WaitCount]," & vbNewLine & _
                        "        100.0 * [wait_time_ms] / SUM ([wait_time_ms]) OVER() AS [Percentage]," & vbNewLine & _
                        "        ROW_NUMBER() OVER(ORDER BY [wait_time_ms] DESC) AS [RowNum]" & vbNewLine & _
                        "    FROM sys.dm_os_wait_stats" & vbNewLine & _
                        "    WHERE [wait_type] NOT IN (" & vbNewLine & _
                        "        N'BROKER_EVENTHANDLER',             N'BROKER_RECEIVE_WAITFOR'," & vbNewLine & _
                        "        N'BROKER_TASK_STOP',                N'BROKER_TO_FLUSH'," & vbNewLine & _
                        "        N'BROKER_TRANSMITTER',              N'CHECKPOINT_QUEUE'," & vbNewLine & _
                        "        N'CHKPT',                           N'CLR_AUTO_EVENT'," & vbNewLine & _
                        "        N'CLR_MANUAL_EVENT',                N'CLR_SEMAPHORE'," & vbNewLine & _
                        "        N'DBMIRROR_DBM_EVENT',              N'DBMIRROR_EVENTS_QUEUE'," & vbNewLine & _
                        "        N'DBMIRROR_WORKER_QUEUE',           N'DBMIRRORING_CMD'," & vbNewLine & _
                        "        N'DIRTY_PAGE_POLL',                 N'DISPATCHER_QUEUE_SEMAPHORE'," & vbNewLine & _
                        "        N'EXECSYNC',                        N'FSAGENT'," & vbNewLine & _
                        "        N'FT_IFTS_SCHEDULER_IDLE_WAIT',     N'FT_IFTSHC_MUTEX'," & vbNewLine & _
                        "        N'HADR_CLUSAPI_CALL',               N'HADR_FILESTREAM_IOMGR_IOCOMPLETION'," & vbNewLine & _
                        "        N'HADR_LOGCAPTURE_WAIT',            N'HADR_NOTIFICATION_DEQUEUE'," & vbNewLine & _
                        "        N'HADR_TIMER_TASK',                 N'HADR_WORK_QUEUE'," & vbNewLine & _
                        "        N'KSOURCE_WAKEUP',                  N'LAZYWRITER_SLEEP'," & vbNewLine & _
                        "        N'LOGMGR_QUEUE',                    N'ONDEMAND_TASK_QUEUE'," & vbNewLine & _
                        "        N'PWAIT_ALL_COMPONENTS_INITIALIZED'," & vbNewLine & _
                        "        N'QDS_PERSIST_TASK_MAIN_LOOP_SLEEP'," & vbNewLine & _
                        "        N'QDS_CLEANUP_STALE_QUERIES_TASK_MAIN_LOOP_SLEEP'," & vbNewLine & _
                        "        N'REQUEST_FOR_DEADLOCK_SEARCH',     N'RESOURCE_QUEUE'," & vbNewLine & _
                        "        N'SERVER_IDLE_CHECK',               N'SLEEP_BPOOL_FLUSH'," & vbNewLine & _
                        "        N'SLEEP_DBSTARTUP',                 N'SLEEP_DCOMSTARTUP'," & vbNewLine & _
                        "        N'SLEEP_MASTERDBREADY',             N'SLEEP_MASTERMDREADY'," & vbNewLine & _
                        "        N'SLEEP_MASTERUPGRADED',            N'SLEEP_MSDBSTARTUP'," & vbNewLine & _
                        "        N'SLEEP_SYSTEMTASK',                N'SLEEP_TASK'," & vbNewLine & _
                        "        N'SLEEP_TEMPDBSTARTUP',             N'SNI_HTTP_ACCEPT'," & vbNewLine & _
                        "        N'SP_SERVER_DIAGNOSTICS_SLEEP',     N'SQLTRACE_BUFFER_FLUSH'," & vbNewLine & _
                        "        N'SQLTRACE_INCREMENTAL_FLUSH_SLEEP'," & vbNewLine & _
                        "        N'SQLTRACE_WAIT_ENTRIES',           N'WAIT_FOR_RESULTS'," & vbNewLine & _
                        "        N'WAITFOR',                         N'WAITFOR_TASKSHUTDOWN'," & vbNewLine & _
                        "        N'WAIT_XTP_HOST_WAIT',              N'WAIT_XTP_OFFLINE_CKPT_NEW_LOG'," & vbNewLine & _
                        "        N'WAIT_XTP_CKPT_CLOSE',             N'XE_DISPATCHER_JOIN'," & vbNewLine & _
                        "        N'XE_DISPATCHER_WAIT',              N'XE_TIMER_EVENT')" & vbNewLine & _
                        "    AND [waiting_tasks_count] > 0" & vbNewLine & _
                        " )" & vbNewLine & _
                        "SELECT" & vbNewLine & _
                        "    MAX ([W1].[wait_type]) AS [WaitType]," & vbNewLine & _
                        "    CAST (MAX ([W1].[WaitS]) AS DECIMAL (16,2)) AS [Wait_S]," & vbNewLine & _
                        "    CAST (MAX ([W1].[ResourceS]) AS DECIMAL (16,2)) AS [Resource_S]," & vbNewLine & _
                        "    CAST (MAX ([W1].[SignalS]) AS DECIMAL (16,2)) AS [Signal_S]," & vbNewLine & _
                        "    MAX ([W1].[WaitCount]) AS [WaitCount]," & vbNewLine & _
                        "    CAST (MAX ([W1].[Percentage]) AS DECIMAL (5,2)) AS [Percentage]," & vbNewLine & _
                        "    CAST ((MAX ([W1].[WaitS]) / MAX ([W1].[WaitCount])) AS DECIMAL (16,4)) AS [AvgWait_S]," & vbNewLine & _
                        "    CAST ((MAX ([W1].[ResourceS]) / MAX ([W1].[WaitCount])) AS DECIMAL (16,4)) AS [AvgRes_S]," & vbNewLine & _
                        "    CAST ((MAX ([W1].[SignalS]) / MAX ([W1].[WaitCount])) AS DECIMAL (16,4)) AS [AvgSig_S]" & vbNewLine & _
                        "FROM [Waits] AS [W1]" & vbNewLine & _
                        "INNER JOIN [Waits] AS [W2]" & vbNewLine & _
                        "    ON [W2].[RowNum] <= [W1].[RowNum]" & vbNewLine & _
                        "GROUP BY [W1].[RowNum]" & vbNewLine & _
                        "HAVING SUM ([W2].[Percentage]) - MAX ([W1].[Percentage]) < 95; -- percentage threshold")


        '''''''''''''''''''''
        'DATABASE SQL
        '''''''''''''''''''''
        dbSql = New Dictionary(Of String, String)
        ' Joins sys.objects for the table name. STATS_DATE gives the last statistics update for
        ' each index. Like the other dbSql queries, it reads catalog views of whichever database
        ' the connection is using.
        dbSql.Add("indexes", "select o.name,i.*, STATS_DATE(i.object_id, index_id) as StatsDate " & vbNewLine & _
                  "from sys.indexes i" & vbNewLine & _
                  "join sys.objects o on o.object_id=i.object_id" & vbNewLine)
        dbSql.Add("index_columns", "select * from sys.index_columns")
        dbSql.Add("columns", "select * from sys.columns")
        dbSql.Add("tables", "select * from sys.tables")
    End Sub
    ''' <summary>
    ''' DoEvents lets the wait cursor paint before a synchronous query blocks the UI thread. Any
    ''' failure is ignored.
    ''' </summary>
    Sub MouseBusy()
        Try
            Cursor.Current = Cursors.WaitCursor
            Application.DoEvents()
        Catch ex As Exception

        End Try
    End Sub

    Sub MouseNormal()
        Try
            Cursor.Current = Cursors.Default
            Application.DoEvents()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Builds a T-SQL string literal by trimming, doubling single quotes and wrapping in quotes, so
    ''' " it's " becomes 'it''s'. Passing Nothing throws, because Trim is called on it.
    ''' </summary>
    Function SqlString(ByVal s As String) As String
        Return "'" & s.Trim().Replace("'", "''") & "'"
    End Function

    ''' <summary>
    ''' Unlike Fill, SqlCommand.ExecuteNonQuery does not open the connection itself, so con must
    ''' already be open. The affected row count is thrown away. On failure, HandleException resets
    ''' the cursor in place of MouseNormal.
    ''' </summary>
    Sub ExecuteNonQuery(ByVal sql As String, Optional ByVal con As SqlConnection = Nothing)
        Try
            MouseBusy()
            If (con Is Nothing) Then
                con = Module1.con
            End If
            Dim sqlCommand As New SqlClient.SqlCommand(sql, con)
            sqlCommand.ExecuteNonQuery()
            MouseNormal()
        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Returns "" when the query failed, returned no rows or the first cell is DBNull, so callers
    ''' cannot tell these cases apart from a real empty string.
    ''' </summary>
    Function ExecSqlReturnFirstString(ByVal sql As String, Optional ByVal con As SqlConnection = Nothing) As String
        Try
            If (con Is Nothing) Then
                con = Module1.con
            End If
            Dim dt As DataTable = ExecSqlReturnDataTable(sql, con)
            If dt Is Nothing Then Return ""
            If dt.Rows.Count = 0 Then Return ""
            If dt.Rows(0).IsNull(0) Then Return ""
            Return CStr(dt.Rows(0).Item(0))
        Catch ex As Exception
            HandleException(ex)
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' Returns 0 on failure, no rows or a null first cell. A value CInt cannot convert raises an
    ''' error that is caught, shown and turned into 0.
    ''' </summary>
    Function ExecSqlReturnFirstInt(ByVal sql As String, Optional ByVal con As SqlConnection = Nothing) As Integer
        Try
            If (con Is Nothing) Then
                con = Module1.con
            End If
            Dim dt As DataTable = ExecSqlReturnDataTable(sql, con)
            If dt Is Nothing Then Return 0
            If dt.Rows.Count = 0 Then Return 0
            If dt.Rows(0).IsNull(0) Then Return 0
            Return CInt(dt.Rows(0).Item(0))
        Catch ex As Exception
            HandleException(ex)
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' SqlDataAdapter.Fill opens a closed connection itself and closes it again afterwards. On any
    ''' error this shows the message and returns Nothing, which callers must check.
    ''' </summary>
    Function ExecSqlReturnDataTable(ByVal sql As String, Optional ByVal con As SqlConnection = Nothing) As DataTable
        Try
            If (con Is Nothing) Then
                con = Module1.con
            End If
            Dim sqlCommand As New SqlClient.SqlCommand(sql, con)
            sqlCommand.CommandType = CommandType.Text

            Dim sqlAdapter As New SqlClient.SqlDataAdapter(sqlCommand)
            Dim dt As New DataTable
            sqlAdapter.Fill(dt)

            Return dt
        Catch ex As Exception
            HandleException(ex)
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Resets the cursor first so the message box is not shown under a wait cursor. ex.ToString
    ''' includes the stack trace.
    ''' </summary>
    Sub HandleException(ByVal ex As Exception)
        MouseNormal()
        MsgBox(ex.ToString)
    End Sub

    ''' <summary>
    ''' Replaces dbResults entirely, so earlier results are discarded. The "(instance)" entry is
    ''' created only on the first successful query, so if every query fails, dbResults stays empty.
    ''' Each failed query is skipped after its error message.
    ''' </summary>
    Sub GetInstanceData()
        dbResults = New Dictionary(Of String, Dictionary(Of String, DataTable))
        For Each key As String In instanceSql.Keys
            Dim dt As DataTable = ExecSqlReturnDataTable(instanceSql(key))
            If dt Is Nothing Then Continue For
            If Not dbResults.ContainsKey("(instance)") Then dbResults.Add("(instance)", New Dictionary(Of String, DataTable))
            dbResults("(instance)").Add(key, dt)
        Next
    End Sub

    ''' <summary>
    ''' Takes the major version from ProductVersion, so "13.0.5026.0" gives 13. It needs
    ''' GetInstanceData to have stored a non-empty instance_info table; otherwise the lookup throws.
    ''' </summary>
    Function GetSqlVersionNumber() As Integer
        Return CInt(Split(CStr(dbResults("(instance)")("instance_info").Rows(0).Item("ProductVersion")), ".")(0))
    End Function
    ''' <summary>
    ''' FileMode.Create overwrites any earlier export for the same order. The stream is closed
    ''' before the dialog opens, so the file is complete when the user locates or uploads it.
    ''' </summary>
    Sub SaveToFile()
        Try
            Dim fileName As String = ExportFileName()


            Dim Strm As New IO.FileStream(fileName, IO.FileMode.Create)
            Dim bf As New Runtime.Serialization.Formatters.Binary.BinaryFormatter()
            bf.Serialize(Strm, dbResults)
            Strm.Close()

            Dim frm As New frmSendResults()
            frm.fileName = fileName
            frm.ShowDialog()
            frm.Dispose()

        Catch ex As Exception
            MsgBox("Error writing file." & vbNewLine & ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Process.Start opens a URL in the default browser. Any failure is ignored without a message.
    ''' </summary>
    Sub OpenWebPage(ByVal url As String)
        Try
            Process.Start(url)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' OrderId "#1234" gives MyDocuments\Order_1234.bin.
    ''' </summary>
    Function ExportFileName() As String
        Return FileIO.SpecialDirectories.MyDocuments & "\Order_" & Replace(OrderId, "#", "") & ".bin"
    End Function


End Module
