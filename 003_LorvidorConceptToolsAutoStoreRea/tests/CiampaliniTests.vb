Imports System.Net
Imports System.Net.Sockets
Imports Lorvidor.Concept.Database
Imports Lorvidor.Concept.Database.SqlBuilder
Imports Stubs.SqlServer

''' <summary>
''' Runs the tool as its start joins it, over the SQL Server stand-in with the CONCEPT and WAREHOUSE schemas.
''' </summary>
Public Class CiampaliniTests
    Implements IDisposable

    Private ReadOnly _folder As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
    Private ReadOnly _server As Server
    Private ReadOnly _log As New StringWriter()

    Sub New()
        _server = New Server(0, _folder, Path.Combine(AppContext.BaseDirectory, "CONCEPT.sql"), Path.Combine(AppContext.BaseDirectory, "WAREHOUSE.sql"))
        Console.SetOut(_log)
        Main.Main({ConnectionString("CONCEPT")})
        Insert("CONCEPT", "TAB_MAT", "CDMAT", "S235")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _server.Dispose()
        SqlClient.SqlConnection.ClearAllPools()
        Directory.Delete(_folder, True)
    End Sub

    Private Function ConnectionString(database As String) As String
        Return $"Data Source=127.0.0.1,{_server.Port};Initial Catalog={database};User ID=sa;Password=x;Encrypt=False"
    End Function

    Private Sub Insert(database As String, table As String, ParamArray columnsAndValues() As Object)
        Dim i As New Insert(table, New SqlHandler(ConnectionString(database)), Nothing, "", "A01", "_")
        For index As Integer = 0 To columnsAndValues.Length - 1 Step 2
            i.Columns.Add(columnsAndValues(index), columnsAndValues(index + 1))
        Next
        i.Execute()
    End Sub

    Private Function Rows(database As String, sql As String) As String()
        Dim q As New Query(New SqlHandler(ConnectionString(database)))
        q.Sql.Append(sql)
        Return q.Execute("").Rows.Cast(Of DataRow)().Select(Function(row) String.Join("|", row.ItemArray)).ToArray()
    End Function

    Private Function Setting(index As Integer, key As String) As String
        Dim plugin As New Ciampalini("Ciampalini")
        Return plugin(index, key, Nothing)
    End Function

    ''' <summary>
    ''' A valid configuration of firm 01 and store 01 on the stand-in's WAREHOUSE, with further settings in pairs.
    ''' </summary>
    Private Sub Configure(index As Integer, machine As String, ParamArray keysAndValues() As String)
        Dim settings As String() = {"AZI", "01", "MAC", machine, "MAG", "01", "PREFIX_UBI", "CP", "SERVERNAME", $"127.0.0.1,{_server.Port}", "DATABASENAME", "WAREHOUSE", "USERNAME", "sa"}
        settings = settings.Concat(keysAndValues).ToArray()
        For pair As Integer = 0 To settings.Length - 1 Step 2
            Main.ConceptHelper.SaveConfig($"CIAMPALINI_{index:00}_{settings(pair)}", "", settings(pair + 1), "test")
        Next
    End Sub

    Private Sub AddSheet(article As String, warehouseCode As String, Optional isSheet As Integer = 1)
        Insert("CONCEPT", "A01_ART_ICO", "CDART", article, "ARDES", "Sheet " & article, "ARLAM", isSheet, "ARTUB", 0, "ARMAT", "S235", "DTINS", "2026-01-01 08:00:00")
        Insert("CONCEPT", "A01_ART_FMT", "CDART", article, "CDFMT", "F" & article, "LMCOE", warehouseCode, "LMDMX", 3000, "LMPES", 12.3456, "DTINS", "2026-01-01 08:00:00")
    End Sub

    Private Sub AddPipe(article As String, Optional isPipe As Integer = 1, Optional articleClass As String = "", Optional withFormat As Boolean = True)
        Insert("CONCEPT", "A01_ART_ICO", "CDART", article, "ARDES", "Pipe " & article, "ARLAM", 0, "ARTUB", isPipe, "ARMAT", "S235", "ARCLA", articleClass, "ARCOE", 4.567, "DTINS", "2026-01-01 08:00:00")
        If withFormat Then
            Insert("CONCEPT", "A01_ART_FMT", "CDART", article, "CDFMT", "F" & article, "DTINS", "2026-01-01 08:00:00")
        End If
    End Sub

    Private Sub AddStock(code As String, box As String, pieces As Integer, length As String)
        Insert("WAREHOUSE", "SSAGIAC", "XART", code, "XBOX", box, "XNUMBAR", pieces, "XLUNG", length)
    End Sub

    <Fact>
    Public Sub ConfigurationIsCheckedWhenThePluginIsCreated()
        Dim unconfigured As New Ciampalini("Ciampalini")
        unconfigured.Execute()
        Assert.Contains("ALERT No valid configuration found!", _log.ToString())
        Assert.Contains("No configurations found.", _log.ToString())

        Configure(1, "M1", "SHEETS_WAREHOUSE", "1")
        Main.ConceptHelper.SaveConfig("CIAMPALINI_02_AZI", "", "01", "test")
        Main.ConceptHelper.SaveConfig("CIAMPALINI_02_MAC", "", "M2", "test")
        Configure(4, "M4")
        Dim plugin As New Ciampalini("Ciampalini")
        plugin.Execute()

        Assert.Contains("ALERT Store not configured. | parameter: MAG", _log.ToString())
        Assert.Contains("not allowed for configuration issues. | warehouse plugin prefix: CIAMPALINI_ | configuration index: 02", _log.ToString())
        Assert.DoesNotContain("configuration index: 04", _log.ToString())
        Assert.Equal({"MACHINELINK_LASTSYNC_M1|01"}, Rows("CONCEPT", "SELECT CDCFG, CDAZI FROM TAB_CFG WHERE CDCFG LIKE 'MACHINELINK%'"))
    End Sub

    <Fact>
    Public Sub SheetsWriteUpdatesOrInsertsArticlesAndReadRebuildsUnits()
        Configure(1, "M1", "SHEETS_WAREHOUSE", "1", "WRITE", "1", "READ", "1")
        AddSheet("A1", "L1")
        AddSheet("A2", "L2", isSheet:=0)
        AddSheet("A3", "L3")
        Insert("WAREHOUSE", "SSAARTI", "XART", "L1", "XDESC", "old", "XUNQUANT", "MT", "XLUNG", "1", "XQP", 1.0)
        AddStock("L1", "17", 5, "")
        AddStock("L2", "18", 3, "")
        Insert("CONCEPT", "A01_UBI_DET", "CDMAG", "01", "CDUBI", "CP99", "CDART", "A3", "UDQTA", 2, "UDTIP", "M")
        Insert("CONCEPT", "A01_UBI_DET", "CDMAG", "01", "CDUBI", "XX1", "CDART", "A3", "UDQTA", 2, "UDTIP", "M")

        Call New Ciampalini("Ciampalini").Execute()

        Assert.Equal({"L1|Sheet A1|MT|3000|12.35", "L3|Sheet A3|MT|3000|12.35"}, Rows("WAREHOUSE", "SELECT * FROM SSAARTI ORDER BY XART"))
        Assert.Equal({"01|CP17|CP17|Ciampalini"}, Rows("CONCEPT", "SELECT * FROM A01_UBI_ICO"))
        Assert.Equal({"CP17|A1|5|M|FA1||C", "XX1|A3|2|M|||"}, Rows("CONCEPT", "SELECT CDUBI, CDART, UDQTA, UDTIP, UDINF, UDLOT, UDSTA FROM A01_UBI_DET ORDER BY CDUBI"))
        Assert.NotEmpty(Setting(1, "LASTWRITE"))
    End Sub

    <Fact>
    Public Sub PipesWriteSendsPipesAndFilteredClassesAndReadRebuildsUnits()
        Configure(1, "M1", "PIPES_WAREHOUSE", "1", "WRITE", "1", "READ", "1", "CLASS_FILTER", "CL,CX")
        AddPipe("P1")
        AddPipe("C1", isPipe:=0, articleClass:="CL", withFormat:=False)
        AddPipe("C2", isPipe:=0, articleClass:="ZZ", withFormat:=False)
        AddStock("P1", "20", 4, "6000")

        Call New Ciampalini("Ciampalini").Execute()

        Assert.Equal({"C1|Pipe C1|MT|6000|4.57", "P1|Pipe P1|MT|6000|4.57"}, Rows("WAREHOUSE", "SELECT * FROM SSAARTI ORDER BY XART"))
        Assert.Equal({"CP20|P1|4|M|6000"}, Rows("CONCEPT", "SELECT CDUBI, CDART, UDQTA, UDTIP, UDINF FROM A01_UBI_DET"))
        Assert.NotEmpty(Setting(1, "LASTWRITE_PIPES"))
    End Sub

    <Fact>
    Public Sub ExecuteRunsEveryConfigurationAndSavesItsLastSync()
        Configure(1, "M1", "SHEETS_WAREHOUSE", "1", "WRITE", "1")
        Configure(2, "M2", "PIPES_WAREHOUSE", "1", "WRITE", "1")
        AddSheet("A1", "L1")
        AddPipe("P1")

        Main.Main({ConnectionString("CONCEPT"), "Ciampalini"})

        Assert.Equal({"L1", "P1"}, Rows("WAREHOUSE", "SELECT XART FROM SSAARTI ORDER BY XART"))
        Assert.Equal({"MACHINELINK_LASTSYNC_M1|01|Ciampalini", "MACHINELINK_LASTSYNC_M2|01|Ciampalini"},
                     Rows("CONCEPT", "SELECT CDCFG, CDAZI, CFORI FROM TAB_CFG WHERE CDCFG LIKE 'MACHINELINK%' ORDER BY CDCFG"))
        Assert.Contains("Ciampalini warehouse plugin executed. | configuration index: 02", _log.ToString())
    End Sub

    <Fact>
    Public Sub PipesWriteDoesNotStartFromTheSheetsWriteTime()
        Configure(1, "M1", "SHEETS_WAREHOUSE", "1", "PIPES_WAREHOUSE", "1", "WRITE", "1")
        AddSheet("A1", "L1")
        AddPipe("P1")

        Call New Ciampalini("Ciampalini").Execute()

        Assert.Equal({"L1", "P1"}, Rows("WAREHOUSE", "SELECT XART FROM SSAARTI ORDER BY XART"))
    End Sub

    <Fact>
    Public Sub AFirmsTablesTakeItsPrefixInPlaceOfTheTemplatePrefix()
        Rows("CONCEPT", "CREATE TABLE A02_UBI_ICO (CDMAG NVARCHAR(10), CDUBI NVARCHAR(50))")
        Dim i As New Insert("A01_UBI_ICO", Main.SqlHandler, Nothing, "02", "A01", "_")
        i.Columns.Add("CDUBI", "U2")
        i.Execute()
        Dim q As New Query(Main.SqlHandler)
        q.Sql.Append("SELECT CDUBI FROM A01_UBI_ICO")

        Assert.Equal("U2", CStr(q.ExecuteScalar("02")))
        Assert.Null(q.ExecuteScalar(""))
    End Sub

    <Fact>
    Public Sub UnreachableWarehouseIsLoggedAndTheOtherConfigurationsRun()
        Dim closed As New TcpListener(IPAddress.Loopback, 0)
        closed.Start()
        Dim closedPort As Integer = CType(closed.LocalEndpoint, IPEndPoint).Port
        closed.Stop()
        Configure(1, "M1", "SHEETS_WAREHOUSE", "1", "READ", "1", "SERVERNAME", $"127.0.0.1,{closedPort}")
        Configure(2, "M2", "SHEETS_WAREHOUSE", "1", "WRITE", "1")
        AddSheet("A1", "L1")

        Call New Ciampalini("Ciampalini").Execute()

        Assert.Contains("ERROR Error on connecting to Ciampalini warehouse Database. Read from automated warehouse not executed. | configuration index: 01", _log.ToString())
        Assert.Equal({"L1"}, Rows("WAREHOUSE", "SELECT XART FROM SSAARTI"))
        Assert.Equal(2, Rows("CONCEPT", "SELECT CDCFG FROM TAB_CFG WHERE CDCFG LIKE 'MACHINELINK%'").Length)
    End Sub

End Class
