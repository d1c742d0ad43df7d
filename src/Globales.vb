''' <summary>
''' Values the whole service shares: the connection strings and settings of Web.config.
''' </summary>
Public Module Globales

    ''' <summary>
    ''' Each connection function reads Web.config again on every call. A name missing from
    ''' connectionStrings makes the indexer return Nothing, so reading .ConnectionString throws
    ''' NullReferenceException.
    ''' </summary>
    Public Function NORVALOR_BACKOFICE_ConnectionString() As String
        Return ConfigurationManager.ConnectionStrings("NORVALOR_BACKOFICE_ConnectionString").ConnectionString
    End Function

    Public Function NORVALOR_BACKOFICE_ConnectionString_Sucursal() As String
        Return ConfigurationManager.ConnectionStrings("NORVALOR_BACKOFICE_ConnectionString_Sucursal").ConnectionString
    End Function

    Public Function KLKPOS_ConnectionStringSAP() As String
        Return ConfigurationManager.ConnectionStrings("KLKPOS_ConnectionStringSAP").ConnectionString
    End Function

    Public Function KLKPOS_ConnectionString_ORACLE() As String
        Return ConfigurationManager.ConnectionStrings("KLKPOS_ConnectionString_ORACLE").ConnectionString
    End Function

    Public Function KLKPOS_ConnectionString_PROFIT() As String
        Return ConfigurationManager.ConnectionStrings("KLKPOS_ConnectionString_PROFIT").ConnectionString
    End Function

    ''' <summary>
    ''' These fields are set once, when the module is first used. A key missing from appSettings
    ''' leaves its field Nothing instead of throwing.
    ''' </summary>
    Public UrlAPIProfit As String = ConfigurationManager.AppSettings("UrlAPIProfit")
    Public usuario As String = ConfigurationManager.AppSettings("usuario")
    Public CuentaITF As String = ConfigurationManager.AppSettings("CuentaITF")
    ''' <summary>
    ''' Module fields are Shared, so one DataSet and one counter serve every request in the
    ''' application.
    ''' </summary>
    Public DatosAlm As New DataSet
    Public errores As Integer

End Module
