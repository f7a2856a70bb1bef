' Synchronises one automated sheet warehouse and one automated pipe warehouse with Concept. Each
' numbered configuration (01 to 99) names a firm, machine and store, and gives connection settings
' for a separate SQL Server database. The constructor checks each configuration once and stores a
' valid or invalid flag per index. Execute then goes through those indices in order. For each one
' it pushes changed article master data into the external SSAARTI table and pulls stock rows from
' SSAGIAC back into storage units. The sheet and pipe paths are chosen separately by their own
' flags.
Imports System.Data.SqlClient
Imports System.Text
Imports Lorvidor.Concept.Database
Imports Lorvidor.Concept.Database.SqlBuilder
Imports Lorvidor.Core.Diagnostics.Log

''' <summary>
''' Warehouse plugin whose work is driven entirely by the numbered configuration values read through
''' the base class indexer, keyed by index and parameter name.
''' </summary>
Public Class Ciampalini
    Inherits Warehouse

    ''' <summary>
    ''' Used only to build log text and as the name passed to CreateUbi, so log lines and created
    ''' storage units can be traced to this plugin.
    ''' </summary>
    Private Const WarehouseName As String = "Ciampalini"

    ''' <summary>
    ''' Holds one entry per configuration index found at construction, True when the firm, machine
    ''' and store are all set. Keys run from 1 with no gaps, because scanning stops at the first
    ''' index without AZI. Execute relies on this to know where to stop.
    ''' </summary>
    Private ReadOnly _configurationCheck As Dictionary(Of Integer, Boolean)

    ''' <summary>
    ''' Only validates and logs the configuration. No database is touched here, so a bad server name
    ''' only shows up later, when Execute runs.
    ''' </summary>
    Sub New(name As String)
        MyBase.New(name)

        _configurationCheck = New Dictionary(Of Integer, Boolean)
        ' Scans indices 1 to 99 and stops at the first gap. For example, if 1 and 2 have AZI and 3
        ' does not, only keys 1 and 2 are recorded, and index 4 is never looked at even if it is
        ' filled in.
        For configIndex As Integer = 1 To 99
            ' An empty firm code marks the end of the configuration list. Because of this, a
            ' configuration cannot be added after an empty slot.
            If Me(configIndex, "AZI", "").Length <= 0 Then
                Exit For
            End If
            ' Logs the full settings of each configuration found. PASSWORD is read later for
            ' connections but is not part of this entry.
            Main.Log.Information(New Message($"{WarehouseName} Warehouse Plugin Configuration").
                Append("warehouse plugin prefix", PluginPrefix).
                Append("configuration index", configIndex.ToString("00")).
                Append("firm (AZI)", Me(configIndex, "AZI", "")).
                Append("machine (MAC)", Me(configIndex, "MAC", "")).
                Append("store (MAG)", Me(configIndex, "MAG", "")).
                Append("read enable (READ)", Me(configIndex, "READ", "0")).
                Append("write enable (WRITE)", Me(configIndex, "WRITE", "0")).
                Append("Lantek database server name (SERVERNAME)", Me(configIndex, "SERVERNAME", "")).
                Append("Lantek database name (DATABASENAME)", Me(configIndex, "DATABASENAME", "")).
                Append("Lantek user name (USERNAME)", Me(configIndex, "USERNAME", "")).
                Append("Lantek use network credential (NETWORKCREDENTIAL)", Me(configIndex, "NETWORKCREDENTIAL", "0")))
            ' All three checks run even after one fails, so a single log pass reports every
            ' missing parameter of the index.
            Dim configurationError As Boolean = False
            If Me(configIndex, "AZI", "").Length = 0 Then
                Main.Log.Alert(New Message($"Firm not configured.").
                    Append("parameter", "AZI"))
                configurationError = True
            End If
            If Me(configIndex, "MAC", "").Length = 0 Then
                Main.Log.Alert(New Message($"Warehouse machine not configured.").
                    Append("parameter", "MAC"))
                configurationError = True
            End If
            If Me(configIndex, "MAG", "").Length = 0 Then
                Main.Log.Alert(New Message($"Store not configured.").
                    Append("parameter", "MAG"))
                configurationError = True
            End If
            ' An invalid index is still added as a key. This keeps the keys contiguous, so Execute
            ' reports it as misconfigured instead of treating it as the end of the list.
            If configurationError Then
                _configurationCheck.Add(configIndex, False)
            Else
                _configurationCheck.Add(configIndex, True)
            End If
        Next

        ' Combines all flags with Or: one valid index is enough to skip the alert. An empty
        ' dictionary leaves the value False and raises the alert.
        Dim oneValidConfig = False
        For Each configCheck In _configurationCheck
            oneValidConfig = oneValidConfig Or configCheck.Value
        Next
        ' The alert is only a log entry. Construction still succeeds, and Execute handles invalid
        ' indices one by one.
        If Not oneValidConfig Then
            Main.Log.Alert(New Message($"No valid configuration found!").
                           Append("warehouse", WarehouseName))
        End If
    End Sub

    ''' <summary>
    ''' Entry point of a run. It works through the configurations in index order and runs the write
    ''' step before the read step for sheets, then for pipes. Any exception that escapes the inner
    ''' functions ends the whole run, so later indices are skipped until the next execution.
    ''' </summary>
    Public Overrides Sub Execute()
        Try
            ' Matches the constructor range. Exit For at the first missing key ends the loop, so
            ' with keys 1 and 2 the third pass stops it.
            For configurationIndex As Integer = 1 To 99
                Dim configurationIsOk As Boolean = False
                ' A miss at index 1 means the constructor found no configuration at all. That case
                ' is reported once; a miss at a later index is simply the normal end of the list.
                If Not _configurationCheck.TryGetValue(configurationIndex, configurationIsOk) Then
                    If configurationIndex = 1 Then
                        Main.Log.Alert(New Message($"{WarehouseName} warehouse plugin execution is not allowed. No configurations found.").
                                    Append("warehouse plugin prefix", PluginPrefix))
                    End If
                    Exit For
                Else
                    If Not configurationIsOk Then
                        Main.Log.Alert(New Message($"{WarehouseName} warehouse plugin execution is not allowed for configuration issues.").
                                    Append("warehouse plugin prefix", PluginPrefix).
                                    Append("configuration index", configurationIndex.ToString("00")))
                    Else
                        ' Starts True and is combined with And. The non-short-circuit And still
                        ' runs each later step when an earlier one returned False; a failed sheet
                        ' write still lets the sheet read run. The value only controls the success
                        ' log below.
                        Dim result As Boolean = True
                        ' Flags are stored as numbers. "1" becomes 1 and then True, "0" becomes
                        ' False, and any nonzero number counts as True. A non-numeric value throws
                        ' FormatException, which falls through to the outer Catch and stops the
                        ' run.
                        If Convert.ToBoolean(Convert.ToInt32(Me(configurationIndex, "SHEETS_WAREHOUSE", "0"))) Then
                            If Convert.ToBoolean(Convert.ToInt32(Me(configurationIndex, "WRITE", "0"))) Then
                                result = result And WriteToAutomatedWarehouseSheets(configurationIndex)
                            End If
                            If Convert.ToBoolean(Convert.ToInt32(Me(configurationIndex, "READ", "0"))) Then
                                result = result And ReadFromAutomatedWarehouseSheets(configurationIndex)
                            End If
                        End If
                        ' The pipe flag is tested separately from the sheet flag, so one
                        ' configuration may drive both warehouses, one of them, or neither.
                        If Convert.ToBoolean(Convert.ToInt32(Me(configurationIndex, "PIPES_WAREHOUSE", "0"))) Then
                            If Convert.ToBoolean(Convert.ToInt32(Me(configurationIndex, "WRITE", "0"))) Then
                                result = result And WriteToAutomatedWarehousePipes(configurationIndex)
                            End If
                            If Convert.ToBoolean(Convert.ToInt32(Me(configurationIndex, "READ", "0"))) Then
                                result = result And ReadFromAutomatedWarehousePipes(configurationIndex)
                            End If
                        End If
                        ' SALVATAGGIO DATA DI APPOGGIO DERIVATA DALLA ULTIMA SINCRONIZZAZIONE DI QUESTO CLIENTE
                        Main.ConceptHelper.SaveConfig("MACHINELINK_LASTSYNC_" & Me(configurationIndex, "MAC", ""), Me(configurationIndex, "AZI", ""), DateTime.Now.ToString("dd/MM/yyyy HH:mm:ss"), Me.Name)
                        ' The last-sync value above is saved even when a step failed, in a fixed
                        ' dd/MM/yyyy HH:mm:ss format under a key ending with the machine code, for
                        ' example MACHINELINK_LASTSYNC_M1 for MAC "M1". Failures are logged inside
                        ' each function, so only full success is reported here.
                        If result Then
                            Main.Log.Information(New Message($"{WarehouseName} warehouse plugin executed.").
                                        Append("configuration index", configurationIndex.ToString("00")))
                        End If
                    End If
                End If
            Next
        Catch ex As Exception
            ' Reached only by errors outside the four sync functions, such as an unparsable flag,
            ' because each sync function catches its own exceptions and returns False.
            Main.Log.Error(New Message($"Error executing {WarehouseName} plugin"), ex)
        End Try
    End Sub

#Region "SHEETS WAREHOUSE"
    ''' <summary>
    ''' Reads the whole SSAGIAC stock table from the external database and turns each row whose
    ''' article GetSheetInfo accepts into a storage unit with one detail line. It then hands the
    ''' list of unit codes it generated to CleanSAUAfter. It returns False on a connection or
    ''' processing error and True otherwise, including when the table is empty.
    ''' </summary>
    Private Function ReadFromAutomatedWarehouseSheets(configurationIndex As Integer) As Boolean
        Try
            Dim azi As String = Me(configurationIndex, "AZI", "")
            Dim mag As String = Me(configurationIndex, "MAG", "")
            Dim UBIUsati As New List(Of String)
            Dim dtGiacenze As DataTable
            ' The external connection is built from configuration alone. NETWORKCREDENTIAL follows
            ' the same numeric flag rule, and when it is nonzero IntegratedSecurity is switched on
            ' in addition to the user name and password.
            Dim sqlConnectionStringBuilder As New SqlConnectionStringBuilder With {
                .DataSource = Me(configurationIndex, "SERVERNAME", ""),
                .IntegratedSecurity = Convert.ToBoolean(Convert.ToInt32(Me(configurationIndex, "NETWORKCREDENTIAL", "0"))),
                .InitialCatalog = Me(configurationIndex, "DATABASENAME", ""),
                .UserID = Me(configurationIndex, "USERNAME", ""),
                .Password = Me(configurationIndex, "PASSWORD", "")}
            ' The connection is only needed to fill the DataTable. It is closed before any storage
            ' unit work starts, so the loop below works on an in-memory copy.
            Using sqlConnection As New SqlConnection(sqlConnectionStringBuilder.ConnectionString)
                Try
                    sqlConnection.Open()
                Catch ex As Exception
                    Main.Log.Error(New Message("Error on connecting to Ciampalini warehouse Database. Read from automated warehouse not executed.").
                        Append("configuration index", configurationIndex.ToString("00")), ex)
                    ' Returning here leaves storage units untouched and skips the cleanup call, so
                    ' the last imported state stays as it was.
                    Return False
                End Try
                Dim sbSql As StringBuilder = New StringBuilder()
                sbSql.AppendLine("SELECT *")
                sbSql.AppendLine("FROM SSAGIAC")
                Using SqlCmd As SqlCommand = New SqlCommand(sbSql.ToString, sqlConnection)
                    dtGiacenze = Main.SqlHandler.FillDataTable(SqlCmd)
                End Using
            End Using
            ' A missing or empty result skips both the import and CleanSAUAfter, but the function
            ' still returns True.
            If dtGiacenze IsNot Nothing Then
                If dtGiacenze.Rows.Count > 0 Then
                    For Each dr As DataRow In dtGiacenze.Rows
                        Dim ubication As String = ""
                        Dim codart As String = dr.Item("XART").ToString
                        Dim ubiMaster As String = ""
                        ' ubication and ubiMaster start empty and are passed into GetSheetInfo
                        ' with the firm and article code. Whatever they hold afterwards is given
                        ' to WriteDetUbi. Rows for which GetSheetInfo returns False are skipped
                        ' entirely and are not added to the list of used units.
                        If GetSheetInfo(azi, codart, ubication, ubiMaster, True) Then
                            ' The storage unit code is the configured prefix followed by the
                            ' external box number. With PREFIX_UBI "AS" and XBOX "12" the code is
                            ' "AS12". The same string is used as both code and description.
                            Dim SU As String = Me(configurationIndex, "PREFIX_UBI", "") & dr.Item("XBOX").ToString
                            If CreateUbi(azi, mag, SU, SU, WarehouseName, True) Then
                                ' XNUMBAR is converted with Convert.ToInt32. An empty or
                                ' non-numeric value throws, which ends the loop with False and
                                ' skips CleanSAUAfter, although the rows already handled stay
                                ' written.
                                WriteDetUbi(azi, mag, SU, ubication, Convert.ToInt32(dr.Item("XNUMBAR").ToString), "M", ubiMaster, "", "C")
                            End If
                            ' Added even when CreateUbi returned False, so the list given to
                            ' CleanSAUAfter contains every unit code built from an accepted row,
                            ' not only newly created ones. A box on several rows appears several
                            ' times.
                            UBIUsati.Add(SU)
                        End If
                    Next
                    ' Called with the same firm, store and prefix used to build the codes, once
                    ' after the whole table has been processed.
                    CleanSAUAfter(Me(configurationIndex, "AZI", ""), Me(configurationIndex, "MAG", ""), Me(configurationIndex, "PREFIX_UBI", ""), UBIUsati, "M")
                End If
            End If
            Main.Log.Debug(New Message("ReadFromAutomatedWarehouse sheets executed"))
            Return True
        Catch ex As Exception
            Main.Log.Error(New Message($"{WarehouseName} warehouse plugin - Error on reading from automated sheets warehouse"), ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Sends Concept articles whose format rows were inserted or modified since LASTWRITE into the
    ''' external SSAARTI table. It updates existing codes and inserts new ones, then stores the run
    ''' start time as the new LASTWRITE. It returns False on connection or processing errors.
    ''' </summary>
    Private Function WriteToAutomatedWarehouseSheets(configurationIndex As Integer) As Boolean
        Try
            Dim azi As String = Me(configurationIndex, "AZI", "")
            ' Captured before reading, so changes saved while the run is in progress fall on or
            ' after this time and are picked up again next run.
            Dim startTime As DateTime = Now()
            Dim lastDate As DateTime
            Dim listCount As Integer = 0
            ' LASTWRITE is parsed with Convert.ToDateTime under the current culture. It is written
            ' below from startTime.ToString under the same culture, so both sides use one format.
            If Me(configurationIndex, "LASTWRITE", "").Trim.Length > 0 Then
                lastDate = Convert.ToDateTime(Me(configurationIndex, "LASTWRITE", ""))
            Else
                ' If no last write is found (first execution), sync all the records from 01/01/2000 on
                lastDate = New DateTime(2000, 1, 1)
            End If
            Dim dt As DataTable = Nothing
            Using cn As SqlConnection = New SqlConnection(Main.ConnectionString)
                Try
                    cn.Open()
                Catch ex As Exception
                    Main.Log.Error(New Message($"{WarehouseName} warehouse plugin - Error on open database"), ex)
                    Return False
                End Try
                Dim q As Query = New Query(Main.SqlHandler)
                ' Joins articles to their formats and material, limited to articles with ARLAM =
                ' 1. Either the insert date or the modify date of the format row since the last
                ' write qualifies the row.
                q.Sql.AppendLine("SELECT * FROM A01_ART_ICO ART")
                q.Sql.AppendLine("INNER JOIN A01_ART_FMT FMT ON ART.CDART = FMT.CDART AND ART.ARLAM = 1")
                q.Sql.AppendLine("INNER JOIN TAB_MAT MAT ON ART.ARMAT = MAT.CDMAT")
                q.Sql.AppendLine("WHERE FMT.DTINS >= @LASTDATE")
                q.Sql.AppendLine("OR FMT.DTMDF >= @LASTDATE")
                q.Parameters.Add("LASTDATE", lastDate)
                ' The query is run for the configured firm. An article with several matching
                ' format rows comes back once per row.
                dt = q.Execute(Me(configurationIndex, "AZI", ""))
            End Using
            If dt IsNot Nothing Then
                If dt.Rows.Count > 0 Then
                    Dim sqlConnectionStringBuilder As New SqlConnectionStringBuilder With {
                    .DataSource = Me(configurationIndex, "SERVERNAME", ""),
                    .IntegratedSecurity = Convert.ToBoolean(Convert.ToInt32(Me(configurationIndex, "NETWORKCREDENTIAL", "0"))),
                    .InitialCatalog = Me(configurationIndex, "DATABASENAME", ""),
                    .UserID = Me(configurationIndex, "USERNAME", ""),
                    .Password = Me(configurationIndex, "PASSWORD", "")}
                    Using sqlConnection As New SqlConnection(sqlConnectionStringBuilder.ConnectionString)
                        Try
                            sqlConnection.Open()
                        Catch ex As Exception
                            Main.Log.Error(New Message("Error on connecting to Ciampalini warehouse Database. Write to automated warehouse not executed.").
                        Append("configuration index", configurationIndex.ToString("00")), ex)
                            Return False
                        End Try
                        ' Each article is upserted on its own: a COUNT on XART decides between
                        ' Update and Insert. A code seen twice in one run is inserted the first
                        ' time and updated the second.
                        For Each rwArt As DataRow In dt.Rows
                            'AGGIORNO L'ART
                            Dim q As Query = New Query(Main.SqlHandler, sqlConnection)
                            q.Sql.AppendLine("SELECT COUNT(*) FROM SSAARTI")
                            q.Sql.AppendLine("WHERE XART = @XART")
                            q.Parameters.Add("XART", rwArt("LMCOE").ToString)
                            If Convert.ToInt32(q.ExecuteScalar(azi)) > 0 Then
                                Dim u As Update = New Update("SSAARTI", Main.SqlHandler, sqlConnection, "", "A01", "_")
                                u.Columns.Add("XART", rwArt("LMCOE").ToString)
                                ' Fits the description into 50 characters. A 60-character text is
                                ' cut to its first 50, and a short one gets no padding left after
                                ' TrimEnd.
                                u.Columns.Add("XDESC", rwArt("ARDES").ToString.PadRight(50).Substring(0, 50).TrimEnd)
                                u.Columns.Add("XUNQUANT", Me(configurationIndex, "XUNQUANT", "MT"))
                                u.Columns.Add("XLUNG", rwArt("LMDMX").ToString.PadRight(50).Substring(0, 50).TrimEnd)
                                ' Weight is parsed with the current culture and rounded to two
                                ' decimals, so 7.456 is sent as 7.46. An empty LMPES throws and
                                ' ends the run with False.
                                u.Columns.Add("XQP", Math.Round(Convert.ToDouble(rwArt("LMPES").ToString), 2))
                                u.Execute("WHERE XART = {0}", rwArt("LMCOE").ToString)
                            Else
                                'INSERISCO L'ART
                                Dim i As New Insert("SSAARTI", Main.SqlHandler, sqlConnection, "", "A01", "_")
                                i.Columns.Add("XART", rwArt("LMCOE").ToString)
                                i.Columns.Add("XDESC", rwArt("ARDES").ToString.PadRight(50).Substring(0, 50).TrimEnd)
                                i.Columns.Add("XUNQUANT", Me(configurationIndex, "XUNQUANT", "MT"))
                                i.Columns.Add("XLUNG", rwArt("LMDMX").ToString.PadRight(50).Substring(0, 50).TrimEnd)
                                i.Columns.Add("XQP", Math.Round(Convert.ToDouble(rwArt("LMPES").ToString), 2))
                                i.Execute()
                            End If
                            ' Counts rows written, so duplicates from the join are counted each
                            ' time.
                            listCount += 1
                        Next
                    End Using
                    'SALVATAGGIO ULTIMA DATA DI SINCRONIZZAZIONE
                    UpdateConfig(configurationIndex, "LASTWRITE", startTime.ToString)
                End If
            End If
            ' An Information entry only when articles were sent; an idle run logs at Debug level.
            If listCount > 0 Then
                Main.Log.Information(New Message("WriteToAutomatedWarehouse sheets executed").
                    Append("art updated", listCount.ToString))
            Else
                Main.Log.Debug(New Message("WriteToAutomatedWarehouse sheets executed"))
            End If
            Return True
        Catch ex As Exception
            Main.Log.Error(New Message($"{WarehouseName} warehouse plugin - Error on writing to automated sheets warehouse"), ex)
            Return False
        End Try
    End Function
#End Region

#Region "PIPES WAREHOUSE"
    ''' <summary>
    ''' Same stock import as the sheet path, but without GetSheetInfo. Every SSAGIAC row becomes a
    ''' detail line. XART is used directly as the location value and XLUNG as the quantity text.
    ''' </summary>
    Private Function ReadFromAutomatedWarehousePipes(configurationIndex As Integer) As Boolean
        Try
            Dim azi As String = Me(configurationIndex, "AZI", "")
            Dim mag As String = Me(configurationIndex, "MAG", "")
            Dim UBIUsati As New List(Of String)
            Dim dtGiacenze As DataTable
            Dim sqlConnectionStringBuilder As New SqlConnectionStringBuilder With {
                .DataSource = Me(configurationIndex, "SERVERNAME", ""),
                .IntegratedSecurity = Convert.ToBoolean(Convert.ToInt32(Me(configurationIndex, "NETWORKCREDENTIAL", "0"))),
                .InitialCatalog = Me(configurationIndex, "DATABASENAME", ""),
                .UserID = Me(configurationIndex, "USERNAME", ""),
                .Password = Me(configurationIndex, "PASSWORD", "")}
            Using sqlConnection As New SqlConnection(sqlConnectionStringBuilder.ConnectionString)
                Try
                    sqlConnection.Open()
                Catch ex As Exception
                    Main.Log.Error(New Message("Error on connecting to Ciampalini warehouse Database. Read from automated warehouse not executed.").
                        Append("configuration index", configurationIndex.ToString("00")), ex)
                    Return False
                End Try
                Dim sbSql As StringBuilder = New StringBuilder()
                sbSql.AppendLine("SELECT *")
                sbSql.AppendLine("FROM SSAGIAC")
                Using SqlCmd As SqlCommand = New SqlCommand(sbSql.ToString, sqlConnection)
                    dtGiacenze = Main.SqlHandler.FillDataTable(SqlCmd)
                End Using
            End Using
            If dtGiacenze IsNot Nothing Then
                If dtGiacenze.Rows.Count > 0 Then
                    ' No row is filtered out here, so every row's unit code reaches the used list
                    ' and CleanSAUAfter.
                    For Each dr As DataRow In dtGiacenze.Rows
                        Dim ubication As String = dr.Item("XART").ToString
                        Dim quant As String = dr.Item("XLUNG").ToString
                        ' The unit code is built as in the sheet path. If both paths share a
                        ' PREFIX_UBI, they produce the same codes for the same boxes.
                        Dim SU As String = Me(configurationIndex, "PREFIX_UBI", "") & dr.Item("XBOX").ToString
                        If CreateUbi(azi, mag, SU, SU, WarehouseName, True) Then
                            ' XNUMBAR must parse as an integer. A bad value throws, and the
                            ' function returns False before CleanSAUAfter runs.
                            WriteDetUbi(azi, mag, SU, ubication, Convert.ToInt32(dr.Item("XNUMBAR").ToString), "M", quant, "", "C")
                        End If
                        UBIUsati.Add(SU)
                    Next
                    ' Run once after all rows, and only when the table had rows.
                    CleanSAUAfter(Me(configurationIndex, "AZI", ""), Me(configurationIndex, "MAG", ""), Me(configurationIndex, "PREFIX_UBI", ""), UBIUsati, "M")
                End If
            End If
            Main.Log.Debug(New Message("ReadFromAutomatedWarehouse pipes executed"))
            Return True
        Catch ex As Exception
            Main.Log.Error(New Message($"{WarehouseName} warehouse plugin - Error on reading from automated pipes warehouse"), ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Sends pipe articles changed since LASTWRITE_PIPES, plus class-filtered articles when CLASS_FILTER
    ''' is set.
    ''' </summary>
    Private Function WriteToAutomatedWarehousePipes(configurationIndex As Integer) As Boolean
        ' Follows the sheet write flow but with its own LASTWRITE_PIPES timestamp, so the two
        ' paths track their sync dates independently.
        Try
            Dim azi As String = Me(configurationIndex, "AZI", "")
            Dim startTime As DateTime = Now()
            Dim lastDate As DateTime
            Dim listCount As Integer = 0
            ' Same culture-dependent round trip as LASTWRITE, falling back to 1 January 2000 on
            ' the first run.
            If Me(configurationIndex, "LASTWRITE_PIPES", "").Trim.Length > 0 Then
                lastDate = Convert.ToDateTime(Me(configurationIndex, "LASTWRITE_PIPES", ""))
            Else
                ' If no last write is found (first execution), sync all the records from 01/01/2000 on
                lastDate = New DateTime(2000, 1, 1)
            End If
            Dim articleTable As DataTable = Nothing
            Using cn As SqlConnection = New SqlConnection(Main.ConnectionString)
                Try
                    cn.Open()
                Catch ex As Exception
                    Main.Log.Error(New Message($"{WarehouseName} warehouse plugin - Error on open database"), ex)
                    Return False
                End Try
                ' READING ARTICLE FROM CONCEPT WITH CLASS CONDITION
                Dim q As Query = New Query(Main.SqlHandler)
                q.Sql.AppendLine("SELECT ART.* FROM A01_ART_ICO ART")
                ' Pipe articles are those with ARTUB = 1. Only ART columns are selected, so the
                ' optional UNION ALL branch below returns a matching column list.
                q.Sql.AppendLine("INNER JOIN A01_ART_FMT FMT ON ART.CDART = FMT.CDART AND ART.ARTUB = 1")
                q.Sql.AppendLine("INNER JOIN TAB_MAT MAT ON ART.ARMAT = MAT.CDMAT")
                q.Sql.AppendLine("WHERE FMT.DTINS >= @LASTDATE")
                q.Sql.AppendLine("OR FMT.DTMDF >= @LASTDATE")
                ' CLASS_FILTER is a comma-separated list of class codes. Each code gets its own
                ' parameter, so "A,B" produces @ARCLA0 and @ARCLA1 and the condition ARCLA IN
                ' (@ARCLA0,@ARCLA1).
                If Me(configurationIndex, "CLASS_FILTER", "").Length > 0 Then
                    ' Split does not trim. With "A, B" the second parameter value is " B",
                    ' including the space.
                    Dim classCodes As String() = Me(configurationIndex, "CLASS_FILTER", "").Split(","c)
                    Dim classParameters As New List(Of String)
                    For classIndex As Integer = 0 To classCodes.Length - 1
                        classParameters.Add("@ARCLA" & classIndex.ToString)
                        q.Parameters.Add("ARCLA" & classIndex.ToString, classCodes(classIndex))
                    Next
                    ' UNION ALL keeps duplicates. An article matched by both the format query and
                    ' the class query is upserted and counted twice. The class branch uses the
                    ' article's own dates, not the format dates.
                    q.Sql.AppendLine("UNION ALL")
                    q.Sql.AppendLine("SELECT ART.* FROM A01_ART_ICO ART")
                    q.Sql.AppendLine("WHERE ART.ARCLA IN (" & String.Join(",", classParameters) & ")")
                    q.Sql.AppendLine("AND (ART.DTINS >= @LASTDATE")
                    q.Sql.AppendLine("OR ART.DTMDF >= @LASTDATE )")
                End If
                ' Added after the optional branch because both halves of the union use the same
                ' @LASTDATE parameter.
                q.Parameters.Add("LASTDATE", lastDate)
                articleTable = q.Execute(Me(configurationIndex, "AZI", ""))
            End Using
            If articleTable IsNot Nothing Then
                If articleTable.Rows.Count > 0 Then
                    Dim sqlConnectionStringBuilder As New SqlConnectionStringBuilder With {
                    .DataSource = Me(configurationIndex, "SERVERNAME", ""),
                    .IntegratedSecurity = Convert.ToBoolean(Convert.ToInt32(Me(configurationIndex, "NETWORKCREDENTIAL", "0"))),
                    .InitialCatalog = Me(configurationIndex, "DATABASENAME", ""),
                    .UserID = Me(configurationIndex, "USERNAME", ""),
                    .Password = Me(configurationIndex, "PASSWORD", "")}
                    Using sqlConnection As New SqlConnection(sqlConnectionStringBuilder.ConnectionString)
                        Try
                            sqlConnection.Open()
                        Catch ex As Exception
                            Main.Log.Error(New Message("Error on connecting to Ciampalini warehouse Database. Write to automated warehouse not executed.").
                            Append("configuration index", configurationIndex.ToString("00")), ex)
                            Return False
                        End Try
                        For Each rwArt As DataRow In articleTable.Rows
                            'AGGIORNO L'ART
                            Dim q As Query = New Query(Main.SqlHandler, sqlConnection)
                            q.Sql.AppendLine("SELECT COUNT(*) FROM SSAARTI")
                            q.Sql.AppendLine("WHERE XART = @XART")
                            q.Parameters.Add("XART", rwArt("CDART").ToString)
                            ' The existence check decides Update against Insert for each CDART.
                            ' Here it is called with an empty firm argument, unlike the sheet
                            ' path, which passes AZI.
                            If Convert.ToInt32(q.ExecuteScalar("")) > 0 Then
                                Dim u As Update = New Update("SSAARTI", Main.SqlHandler, sqlConnection, "", "A01", "_")
                                u.Columns.Add("XART", rwArt("CDART").ToString)
                                u.Columns.Add("XDESC", rwArt("ARDES").ToString.PadRight(50).Substring(0, 50).TrimEnd)
                                u.Columns.Add("XUNQUANT", Me(configurationIndex, "XUNQUANT", "MT"))
                                ' Pipe length comes from configuration, not from the article, so
                                ' every pipe gets the same XLUNG (6000 unless XLUNG is set).
                                u.Columns.Add("XLUNG", Me(configurationIndex, "XLUNG", "6000"))
                                ' ARCOE is parsed with the current culture and rounded to two
                                ' decimals. An empty value throws and returns False before
                                ' LASTWRITE_PIPES is saved.
                                u.Columns.Add("XQP", Math.Round(Convert.ToDouble(rwArt("ARCOE").ToString), 2))
                                u.Execute("WHERE XART = {0}", rwArt("CDART").ToString)
                            Else
                                'INSERISCO L'ART
                                Dim i As New Insert("SSAARTI", Main.SqlHandler, sqlConnection, "", "A01", "_")
                                i.Columns.Add("XART", rwArt("CDART").ToString)
                                i.Columns.Add("XDESC", rwArt("ARDES").ToString.PadRight(50).Substring(0, 50).TrimEnd)
                                i.Columns.Add("XUNQUANT", Me(configurationIndex, "XUNQUANT", "MT"))
                                i.Columns.Add("XLUNG", Me(configurationIndex, "XLUNG", "6000"))
                                i.Columns.Add("XQP", Math.Round(Convert.ToDouble(rwArt("ARCOE").ToString), 2))
                                i.Execute()
                            End If
                            listCount += 1
                        Next
                    End Using
                    'SALVATAGGIO ULTIMA DATA DI SINCRONIZZAZIONE
                    UpdateConfig(configurationIndex, "LASTWRITE_PIPES", startTime.ToString)
                End If
            End If
            ' As in the sheet path, the count includes union duplicates.
            If listCount > 0 Then
                Main.Log.Information(New Message("WriteToAutomatedWarehouse pipes executed").
                    Append("art updated", listCount.ToString))
            Else
                Main.Log.Debug(New Message("WriteToAutomatedWarehouse pipes executed"))
            End If
            Return True
        Catch ex As Exception
            Main.Log.Error(New Message($"{WarehouseName} warehouse plugin - Error on writing to automated pipes warehouse"), ex)
            ' Every error in this function, including failures of Update, Insert or UpdateConfig,
            ' ends here and returns False. Execute then skips its success log for this index.
            Return False
        End Try
    End Function
#End Region

End Class
