Imports Lorvidor.Concept.Database.SqlBuilder

''' <summary>
''' Concept's own services for the tool.
''' </summary>
Public Class ConceptHelper

    ''' <summary>
    ''' Stores the setting key of firm azi in Concept's settings table (TAB_CFG), replacing its value.
    ''' </summary>
    Public Sub SaveConfig(key As String, azi As String, value As String, origin As String)
        Dim u As New Update("TAB_CFG", Main.SqlHandler, Nothing, "", "A01", "_")
        u.Columns.Add("CFVAL", value)
        u.Columns.Add("CFORI", origin)
        If u.Execute("WHERE CDCFG = {0} AND CDAZI = {1}", key, azi) = 0 Then
            Dim i As New Insert("TAB_CFG", Main.SqlHandler, Nothing, "", "A01", "_")
            i.Columns.Add("CDCFG", key)
            i.Columns.Add("CDAZI", azi)
            i.Columns.Add("CFVAL", value)
            i.Columns.Add("CFORI", origin)
            i.Execute()
        End If
    End Sub

End Class
