<Collection("Servicio")>
Public Class TmpI9
    Private Shared Function T(Columnas As String, ParamArray Filas As Object()()) As DataSet
        Dim Datos As New DataSet
        Dim Nueva As DataTable = Datos.Tables.Add("LINE")
        Dim Nombres As String() = Columnas.Split(" "c)
        For i As Integer = 0 To Nombres.Length - 1
            Nueva.Columns.Add(Nombres(i), Filas(0)(i).GetType())
        Next
        For Each Fila As Object() In Filas
            Nueva.Rows.Add(Fila)
        Next
        Return Datos
    End Function
    <Fact>
    Public Sub Barrido()
        Dim r As New Text.StringBuilder
        r.AppendLine(Servicio.Llamar("UpdateEnviadoASAP_Status_DataSet", "Facturas", T("NumNota CodCaja EnviadoASAP", {"U9", "U9", True})).ToString())
        r.AppendLine(Servicio.Llamar("GetExistenciaPOS", "DatosArticulo", T("CodArticulo CodigoAlmacen", {"U9", "U9"}, {"U8", "U9"})).ToString())
        r.AppendLine(Servicio.Llamar("CreateUpdateParametrizacionNotificacionesSMS", "IdUsuario", "U9", "DatosNotificacion", T("Nombre Telefono ClaveDescuentoMayorParametrizado PagoEnOM FacturacionconDescuento CambiodePrecio FacturacionenNegativo InicioSesionGerente", {"Ana", "U9tel", True, True, False, False, False, True})).ToString())
        r.AppendLine(Servicio.Llamar("GetNumerosNotificacionSMS", "Caso", "PagoEnOM").ToString())
        r.AppendLine(Servicio.Llamar("GetInfoAppPOS", "Caso", "InicioSesionGerente").ToString())
        For Each m In {"SaveUserSecurityFRONT", "SaveUserSecurity", "SaveUserSecurityNivel", "SaveUserSecurityBackoficeAssigned"}
            r.AppendLine(m & ": " & Servicio.Llamar(m, "Cambios", T("UserID WindowName Mark", {"U9N", "U9Precio", True})).Value)
        Next
        r.AppendLine(Servicio.Llamar("GetUserSecurity", "UserID", "U9N").ToString())
        r.AppendLine(Servicio.Llamar("Getuserlevelbool", "userid", "U9N").ToString())
        r.AppendLine(Servicio.Llamar("GetModulosSecurity", "ID_APP", "FRONT").ToString())
        r.AppendLine(Servicio.Llamar("Get_ParametrizacionImpresoraFiscal").ToString())
        Dim tk As DataSet = Servicio.ComoDataSet(Servicio.Llamar("Get_ParametrizacionTickera"))
        Dim f As DataRow = tk.Tables(0).NewRow()
        For Each c As DataColumn In tk.Tables(0).Columns
            f(c) = If(c.DataType Is GetType(String), "x", If(c.DataType Is GetType(Boolean), CObj(True), 7))
        Next
        f("Id_Printer") = 9 : tk.Tables(0).Rows.InsertAt(f, 0)
        r.AppendLine(Servicio.Llamar("CreateUpdateParametrizacionTickera", "DatosConfiguracionTickera", tk).ToString())
        r.AppendLine(Servicio.Llamar("Get_ParametrizacionTickera").ToString())
        IO.File.WriteAllText("/tmp/i9barrido.txt", r.ToString())
    End Sub
End Class
