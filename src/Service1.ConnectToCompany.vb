Partial Public Class Service1

    ''' <summary>
    ''' Creates oCompany, gives it the SAP company database of Web.config and connects.
    ''' Returns False when it can't, with the reason in sErrMsg.
    ''' </summary>
    Private Function ConnectToCompany() As Boolean
        Dim Datos As New SqlClient.SqlConnectionStringBuilder(KLKPOS_ConnectionStringSAP)
        oCompany = New SAPbobsCOM.Company
        oCompany.Server = Datos.DataSource
        oCompany.CompanyDB = Datos.InitialCatalog
        oCompany.DbUserName = Datos.UserID
        oCompany.DbPassword = Datos.Password
        lRetCode = oCompany.Connect()
        If lRetCode <> 0 Then oCompany.GetLastError(lErrCode, sErrMsg)
        Return lRetCode = 0
    End Function

End Class
