''' <summary>
''' Shared definitions of the business layer: the kinds of database access that a call can name.
''' </summary>
Public Class General
    ''' <summary>
    ''' Each member names the connection string, in the calling program's .config, that the queries run on.
    ''' </summary>
    Public Enum tipoAcceso
        SqlServer
    End Enum
End Class
