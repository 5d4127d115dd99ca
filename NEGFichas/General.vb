''' <summary>
''' Runs SQL on the database that an access type names: the connection string of that name in the
''' calling program's .config, opened through the factory of its providerName. Errors reach the caller.
''' </summary>
Public Class General
    Public Function EjecutarSelect(ByVal sql As String, ByVal tipoAcceso As NEGGeneral.General.tipoAcceso) As DataTable
        Dim dtResultado As New DataTable
        Using cn As DbConnection = Conectar(tipoAcceso), cmd As DbCommand = cn.CreateCommand()
            cmd.CommandText = sql
            dtResultado.Load(cmd.ExecuteReader())
        End Using
        Return dtResultado
    End Function
    Public Sub EjecutarSQL(ByVal sql As String, ByVal tipoAcceso As NEGGeneral.General.tipoAcceso)
        Using cn As DbConnection = Conectar(tipoAcceso), cmd As DbCommand = cn.CreateCommand()
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()
        End Using
    End Sub
    Private Function Conectar(ByVal tipoAcceso As NEGGeneral.General.tipoAcceso) As DbConnection
        Dim cadena As ConnectionStringSettings = ConfigurationManager.ConnectionStrings(tipoAcceso.ToString())
        Dim cn As DbConnection = DbProviderFactories.GetFactory(cadena.ProviderName).CreateConnection()
        cn.ConnectionString = cadena.ConnectionString
        cn.Open()
        Return cn
    End Function
End Class
