Imports Lorvidor.Concept.Database
Imports Lorvidor.Concept.Database.SqlBuilder

''' <summary>
''' A warehouse plugin. Its settings are rows of Concept's settings table (TAB_CFG, with no firm) under keys
''' made of PluginPrefix, the configuration index as two digits and the setting's name: CIAMPALINI_01_AZI.
''' Storage units (A01_UBI_ICO) and their contents (A01_UBI_DET) belong to a store (MAG) of a firm.
''' </summary>
Public MustInherit Class Warehouse

    Public ReadOnly Property Name As String
    Public ReadOnly Property PluginPrefix As String

    Sub New(name As String)
        Me.Name = name
        PluginPrefix = name.ToUpperInvariant() & "_"
    End Sub

    Public MustOverride Sub Execute()

    ''' <summary>
    ''' The plugin's setting for a configuration index, or defaultValue when it has none.
    ''' </summary>
    Default Public ReadOnly Property Item(index As Integer, key As String, defaultValue As String) As String
        Get
            Dim q As New Query(Main.SqlHandler)
            q.Sql.AppendLine("SELECT CFVAL FROM TAB_CFG WHERE CDCFG = @CDCFG AND CDAZI = @CDAZI")
            q.Parameters.Add("CDCFG", SettingKey(index, key))
            q.Parameters.Add("CDAZI", "")
            Dim value As Object = q.ExecuteScalar("")
            Return If(value Is Nothing OrElse IsDBNull(value), defaultValue, value.ToString())
        End Get
    End Property

    Public Sub UpdateConfig(index As Integer, key As String, value As String)
        Main.ConceptHelper.SaveConfig(SettingKey(index, key), "", value, Name)
    End Sub

    Private Function SettingKey(index As Integer, key As String) As String
        Return PluginPrefix & index.ToString("00") & "_" & key
    End Function

    ''' <summary>
    ''' Finds the sheet format whose warehouse code (LMCOE) is codart: ubication gets its article and ubiMaster
    ''' its format code. With onlySheets, the article must be a sheet (ARLAM = 1).
    ''' </summary>
    Protected Function GetSheetInfo(azi As String, codart As String, ByRef ubication As String, ByRef ubiMaster As String, onlySheets As Boolean) As Boolean
        Dim q As New Query(Main.SqlHandler)
        q.Sql.AppendLine("SELECT FMT.CDART, FMT.CDFMT FROM A01_ART_FMT FMT")
        q.Sql.AppendLine("INNER JOIN A01_ART_ICO ART ON ART.CDART = FMT.CDART")
        q.Sql.AppendLine("WHERE FMT.LMCOE = @LMCOE")
        If onlySheets Then
            q.Sql.AppendLine("AND ART.ARLAM = 1")
        End If
        q.Parameters.Add("LMCOE", codart)
        Dim formats As DataTable = q.Execute(azi)
        If formats.Rows.Count = 0 Then
            Return False
        End If
        ubication = formats.Rows(0)("CDART").ToString()
        ubiMaster = formats.Rows(0)("CDFMT").ToString()
        Return True
    End Function

    ''' <summary>
    ''' Says whether the storage unit code exists in store mag, creating it first when create is set.
    ''' </summary>
    Protected Function CreateUbi(azi As String, mag As String, code As String, description As String, origin As String, create As Boolean) As Boolean
        Dim q As New Query(Main.SqlHandler)
        q.Sql.AppendLine("SELECT COUNT(*) FROM A01_UBI_ICO WHERE CDMAG = @CDMAG AND CDUBI = @CDUBI")
        q.Parameters.Add("CDMAG", mag)
        q.Parameters.Add("CDUBI", code)
        If Convert.ToInt32(q.ExecuteScalar(azi)) > 0 Then
            Return True
        End If
        If Not create Then
            Return False
        End If
        Dim i As New Insert("A01_UBI_ICO", Main.SqlHandler, Nothing, azi, "A01", "_")
        i.Columns.Add("CDMAG", mag)
        i.Columns.Add("CDUBI", code)
        i.Columns.Add("UBDES", description)
        i.Columns.Add("UBORI", origin)
        i.Execute()
        Return True
    End Function

    ''' <summary>
    ''' Writes the unit's content row for the article, replacing the one that an earlier read wrote.
    ''' </summary>
    Protected Sub WriteDetUbi(azi As String, mag As String, unit As String, article As String, quantity As Integer, type As String, info As String, lot As String, state As String)
        Dim u As New Update("A01_UBI_DET", Main.SqlHandler, Nothing, azi, "A01", "_")
        u.Columns.Add("UDQTA", quantity)
        u.Columns.Add("UDTIP", type)
        u.Columns.Add("UDINF", info)
        u.Columns.Add("UDLOT", lot)
        u.Columns.Add("UDSTA", state)
        If u.Execute("WHERE CDMAG = {0} AND CDUBI = {1} AND CDART = {2}", mag, unit, article) = 0 Then
            Dim i As New Insert("A01_UBI_DET", Main.SqlHandler, Nothing, azi, "A01", "_")
            i.Columns.Add("CDMAG", mag)
            i.Columns.Add("CDUBI", unit)
            i.Columns.Add("CDART", article)
            For Each column In u.Columns
                i.Columns.Add(column.Key, column.Value)
            Next
            i.Execute()
        End If
    End Sub

    ''' <summary>
    ''' Empties the units of store mag whose code starts with prefix and that this read did not see
    ''' (usedUnits): their contents of that type are deleted.
    ''' </summary>
    Protected Sub CleanSAUAfter(azi As String, mag As String, prefix As String, usedUnits As List(Of String), type As String)
        Dim q As New Query(Main.SqlHandler)
        q.Sql.AppendLine("SELECT DISTINCT CDUBI FROM A01_UBI_DET WHERE CDMAG = @CDMAG AND UDTIP = @UDTIP")
        q.Parameters.Add("CDMAG", mag)
        q.Parameters.Add("UDTIP", type)
        For Each row As DataRow In q.Execute(azi).Rows
            Dim unit As String = row("CDUBI").ToString()
            If unit.StartsWith(prefix) AndAlso Not usedUnits.Contains(unit) Then
                Dim d As New Query(Main.SqlHandler)
                d.Sql.AppendLine("DELETE FROM A01_UBI_DET WHERE CDMAG = @CDMAG AND CDUBI = @CDUBI AND UDTIP = @UDTIP")
                d.Parameters.Add("CDMAG", mag)
                d.Parameters.Add("CDUBI", unit)
                d.Parameters.Add("UDTIP", type)
                d.ExecuteNonQuery(azi)
            End If
        Next
    End Sub

End Class
