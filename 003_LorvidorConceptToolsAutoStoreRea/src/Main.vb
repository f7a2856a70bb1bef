Imports Lorvidor.Concept.Database
Imports Lorvidor.Core.Diagnostics.Log

''' <summary>
''' The AutoStoreReader tool: its start and the objects that its warehouse plugins share.
''' </summary>
Public Module Main

    Public Log As New Logger()
    Public ConnectionString As String
    Public SqlHandler As SqlHandler
    Public ConceptHelper As ConceptHelper

    ''' <summary>
    ''' args(0) is the Concept connection string; each further argument names a warehouse plugin (a Warehouse
    ''' class of this program) to create and execute.
    ''' </summary>
    Sub Main(args As String())
        If args.Length = 0 Then
            Log.Alert(New Message("Usage: AutoStoreReader ""<Concept connection string>"" <warehouse plugin> ..."))
            Return
        End If
        ConnectionString = args(0)
        SqlHandler = New SqlHandler(ConnectionString)
        ConceptHelper = New ConceptHelper()
        For Each pluginName As String In args.Skip(1)
            Dim pluginType As Type = GetType(Warehouse).Assembly.GetTypes().FirstOrDefault(
                Function(t) t.IsSubclassOf(GetType(Warehouse)) AndAlso Not t.IsAbstract AndAlso String.Equals(t.Name, pluginName, StringComparison.OrdinalIgnoreCase))
            If pluginType Is Nothing Then
                Log.Alert(New Message("Warehouse plugin not found.").Append("warehouse", pluginName))
            Else
                DirectCast(Activator.CreateInstance(pluginType, pluginName), Warehouse).Execute()
            End If
        Next
    End Sub

End Module
