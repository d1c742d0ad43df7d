''' <summary>
''' Users, levels and access rights; settings, registers (cajas) and notification addresses;
''' exchange rates and their way to the central office, through the started service.
''' </summary>
<Collection("Servicio")>
Public Class UsuariosConfiguracionTests

    ''' <summary>A DataSet of one table: the column names, then one array of values a row.</summary>
    Private Shared Function Tabla(Columnas As String, ParamArray Filas As Object()()) As DataSet
        ' Each column's type comes from the value in the first row, so at least one row is needed
        ' and no first-row value may be Nothing. For example, Tabla("CodFPago", {"U3EF"}) gives
        ' one String column with one row.
        Dim Datos As New DataSet
        Dim Nueva As DataTable = Datos.Tables.Add()
        ' Column names are split on single spaces, so the names and each row's values must line up
        ' in count and order.
        Dim Nombres As String() = Columnas.Split(" "c)
        For i As Integer = 0 To Nombres.Length - 1
            Nueva.Columns.Add(Nombres(i), Filas(0)(i).GetType())
        Next
        For Each Fila As Object() In Filas
            Nueva.Rows.Add(Fila)
        Next
        Return Datos
    End Function

    Private Shared Function Filas(Metodo As String, ParamArray Argumentos() As Object) As DataRowCollection
        ' Only the first table of the answer is read.
        Return Servicio.Tablas(Metodo, Argumentos).Tables(0).Rows
    End Function

    Private Shared Function Usuario(Id As String, Clave As String, Bloqueado As Boolean) As String
        ' Every user made here gets level U1NIVEL. The Boolean goes out as "true" or "false"
        ' through Servicio.Llamar.
        Return Servicio.Llamar("CreateUpdateUsuarios", "Id_usuario", Id, "Nombre", "Ana " & Id, "Password1", Clave,
                               "Bloqueado", Bloqueado, "Nivel", "U1NIVEL", "CodVenSap", "1").Value
    End Function

    Private Shared Function Caja(Codigo As String) As String
        ' Each register gets two warehouses, U3A1 as default and U3A2 not, and the same single
        ' payment and refund form.
        Return Servicio.Llamar("CreateUpdateCaja", "CodCaja", Codigo, "NomCaja", "Caja " & Codigo, "FechaCreacion", Date.Today,
                               "FechaModificacion", Date.Today, "ModeloImpresora", "HKA", "DatosAlmacenes",
                               Tabla("CodigoAlmacen AlmacenPredeterminado", {"U3A1", True}, {"U3A2", False}),
                               "DatosFormaPago", Tabla("CodFPago", {"U3EF"}), "DatosFormaReintegro", Tabla("CodFPago", {"U3EF"})).Value
    End Function

    <Fact>
    Public Sub UnUsuarioConNivelYPermisosEntraYSoloAbreSusVentanas()
        ' The level is saved before the user who refers to it.
        Assert.Equal("SUCCESSFULL", Servicio.Llamar("CreateUpdateNivelUsuarios", "Id_usuario", "U1NIVEL", "Jerarquia", 1, "ModificaPermiso", True).Value)
        Assert.Equal("SUCCESSFULL", Usuario("U1", "U1clave", False))
        ' Rights are keyed by the level in the UserID column, not by the user. U1Caja is marked
        ' and U1Precios is not. This method answers "1", not SUCCESSFULL.
        Assert.Equal("1", Servicio.Llamar("SaveUserSecurityBACKOFFICE", "Cambios",
                                          Tabla("UserID WindowName Mark", {"U1NIVEL", "U1Caja", True}, {"U1NIVEL", "U1Precios", False})).Value)
        ' U1 reaches each window through its level, so the marked window gives true and the
        ' unmarked one false.
        Assert.Equal("true", Servicio.Llamar("HasAccess", "UserID", "U1", "Window", "U1Caja").Value)
        Assert.Equal("false", Servicio.Llamar("HasAccess", "UserID", "U1", "Window", "U1Precios").Value)
        Assert.Equal("U1NIVEL", Filas("Login", "Pass", "U1clave")(0)("Nivel"))
        ' Both saved windows come back, including the unmarked one.
        Assert.Equal(2, Filas("GetUserSecurityBackOffice", "UserID", "U1NIVEL").Count)
        Assert.Equal("true", Servicio.Llamar("GetNivelUsuariosAsignado", "Id_Usuario", "U1NIVEL").Value)
        Servicio.Llamar("SaveUserSecurityNivel", "Cambios", Tabla("UserID WindowName Mark", {"U1NIVEL", "U1Caja", True}, {"U1NIVEL", "U1Precios", False}))
        Dim Roles = Function(Ventana As String, Caso As Integer) Filas("Roles_Buscar_Todos", "CodigoRol", "", "Tipo", Ventana, "Caso", Caso).Cast(Of DataRow).Count(Function(r) CStr(r("Id_Usuario")) = "U1NIVEL")
        ' The marked window counts once under Caso 1. The unmarked one counts 0 under Caso 1 and 1
        ' under Caso 0.
        Assert.Equal({1, 0, 1}, {Roles("U1Caja", 1), Roles("U1Precios", 1), Roles("U1Precios", 0)})
    End Sub

    <Fact>
    Public Sub LosGruposDeArticulosDeUnCargoSeGuardanYSeLeen()
        Dim Grupos As DataSet = Tabla("CodigoGrupo NombreGrupo", {"U4G1", "Grupo 1"}, {"U4G2", "Grupo 2"})
        ' The table is renamed DatosServicio before it is sent.
        Grupos.Tables(0).TableName = "DatosServicio"
        Assert.Equal("SUCCESSFULL", Servicio.Valor("CreateUpdateGrupoCargos", "Id_Cargo", "U4C", "Cargo", "Cajero", "DatosServicio", Grupos, "ActivarComision", True, "PorcComision", 2.5D))
        ' Expects the two groups back in the order they were saved.
        Assert.Equal({"U4G1", "U4G2"}, Filas("GetGrupoArticulosCargos", "Id_Cargo", "U4C").Cast(Of DataRow).Select(Function(r) CStr(r("CodigoGrupo"))).ToArray())
        Assert.Equal("SUCCESSFULL", Servicio.Valor("CreateUpdateGruposDelete", "Id_Cargo", "U4C"))
        Assert.Equal(0, Filas("GetGrupoArticulosCargos", "Id_Cargo", "U4C").Count)
    End Sub

    <Fact>
    Public Sub UnUsuarioBloqueadoNoEntraNiAbreVentanas()
        ' Marks U1Caja for level U1NIVEL, so the false that follows rests on the block rather than
        ' on an unmarked window.
        Servicio.Llamar("SaveUserSecurityBACKOFFICE", "Cambios", Tabla("UserID WindowName Mark", {"U1NIVEL", "U1Caja", True}))
        Assert.Equal("SUCCESSFULL", Usuario("U1B", "U1Bclave", True))
        ' A blocked user's password gives no login row.
        Assert.Equal(0, Filas("Login", "Pass", "U1Bclave").Count)
        Assert.Equal("false", Servicio.Llamar("HasAccess", "UserID", "U1B", "Window", "U1Caja").Value)
        Assert.Equal("SUCCESSFULL", Servicio.Llamar("DeleteUsuarios", "Id_Usuario", "U1B").Value)
        ' Deleting the same user twice gives UNSUCCESSFULL the second time.
        Assert.Equal("UNSUCCESSFULL", Servicio.Llamar("DeleteUsuarios", "Id_Usuario", "U1B").Value)
    End Sub

    <Fact>
    Public Sub UnUsuarioDelPortalEntraConLosAccesosDeSuPerfil()
        Dim Hoy As Object() = {"FechaCreacion", Date.Today, "FechaModificacion", Date.Today}
        ' Profile and user are sent with Id 0. The results of both saves are not checked; the
        ' logins below are.
        Servicio.Llamar("InsertOrUpdatePerfil", {"IdPerfil", 0, "PerfilUsuario", "U2Perfil", "Accesos", "U2Ventas", "Usuario", "U2"}.Concat(Hoy).ToArray())
        Servicio.Llamar("InsertOrUpdateUsuario", {"Id_Usuario", 0, "Usuario", "U2user", "Password", "U2clave", "Perfil", "U2Perfil", "UsuarioSistema", "U2"}.Concat(Hoy).ToArray())
        Assert.Equal("U2Ventas", Filas("Get_Login", "NombreUsuario", "U2user", "Password", "U2clave")(0)("Accesos"))
        ' A wrong password gives no rows instead of an error.
        Assert.Equal(0, Filas("Get_Login", "NombreUsuario", "U2user", "Password", "otra").Count)
    End Sub

    <Fact>
    Public Sub UnaCajaSeGuardaConSusAlmacenesFormasDePagoYLaEmpresaConSusCorreos()
        Assert.Equal("SUCCESSFULL", Caja("U3CAJA"))
        Assert.Equal("Caja U3CAJA", Filas("GetCajaSelect", "CodCaja", "U3CAJA")(0)("NomCaja"))
        ' Both warehouses given in Caja come back.
        Assert.Equal(2, Filas("GetCaja_Almacen", "CodCaja", "U3CAJA").Count)
        Assert.Equal("U3EF", Filas("GetCaja_FormaPago", "CodCaja", "U3CAJA")(0)("CodFPago"))
        Assert.Equal("SUCCESSFULL", Servicio.Llamar("CreateUpdateEmpresa", "Rif", "J-U3", "RazonSocial", "Empresa U3", "IGTF", True).Value)
        Assert.Equal("J-U3", Filas("CargarEmpresa")(0)("Rif"))
        Assert.Equal("SUCCESSFULL", Servicio.Llamar("CreateUpdateParametrizacionNotificacionesEmail", "IdUsuario", "U3", "DatosNotificacion",
            Tabla("Nombre Email ClaveDescuentoMayorParametrizado SolicitudReposicionStock SolicitudTransferenciaStock ModificacionsdeTasaCambio",
                  {"Ana", "u3a@x.com", False, False, False, True}, {"Luis", "u3b@x.com", True, False, False, False})).Value)
        ' Only the first address has ModificacionsdeTasaCambio marked, so it is the first one
        ' returned for that case.
        Assert.Equal("u3a@x.com", Filas("GetCorreoNotificacion", "Caso", "ModificacionsdeTasaCambio")(0)("Email"))
    End Sub

    <Fact>
    Public Sub UnCorreoQuitadoDeLaListaSeBorra()
        Dim Lista = Function(Correos As String()) Tabla("Nombre Email ClaveDescuentoMayorParametrizado SolicitudReposicionStock SolicitudTransferenciaStock ModificacionsdeTasaCambio",
            Correos.Select(Function(c) New Object() {"Ana", c, True, False, False, False}).ToArray())
        ' The second save sends only the second address. The test expects it to replace the saved
        ' list, leaving that address alone in the whole table.
        Servicio.Llamar("CreateUpdateParametrizacionNotificacionesEmail", "IdUsuario", "U3", "DatosNotificacion", Lista({"u3c@x.com", "u3d@x.com"}))
        Servicio.Llamar("CreateUpdateParametrizacionNotificacionesEmail", "IdUsuario", "U3", "DatosNotificacion", Lista({"u3d@x.com"}))
        Assert.Equal({"u3d@x.com"}, Filas("GetCorreoNotificacionAll").Cast(Of DataRow).Select(Function(r) CStr(r("Email"))))
    End Sub

    <Fact>
    Public Sub ElProximoNumeroDeCajaSigueAlMayor()
        Assert.Equal("SUCCESSFULL", Caja("ZZU30009"))
        ' The next number is the highest code with its digits raised by one, keeping their width:
        ' 0009 becomes 0010.
        Assert.Equal("ZZU30010", Servicio.Llamar("GetNextCajasNumber").Value)
    End Sub

    <Fact>
    Public Sub ElSerialDeUnBilleteSePideSalvoQueSeConfigureLoContrario()
        ' With no serial setting for this currency and value, the service asks for a serial.
        Assert.Equal("true", Servicio.Llamar("GetSerialSolicitado", "CodMoneda", "U3USD", "ValorMoneda", 50D).Value)
        Assert.Equal("SUCCESSFULL", Servicio.Llamar("CreateUpdateParametrizacionSerialesOM", "IdUsuario", "U3", "DatosSeriales",
            Tabla("CodMoneda TipoMoneda ValorMoneda SerialSolicitado", {"U3USD", "USD", 100D, False})).Value)
        ' Once value 100 is set to SerialSolicitado False, the answer for 100 turns to false.
        Assert.Equal("false", Servicio.Llamar("GetSerialSolicitado", "CodMoneda", "U3USD", "ValorMoneda", 100D).Value)
    End Sub

    <Fact>
    Public Sub UnaTasaNuevaQuedaAuditadaYLlegaALaTiendaHastaMarcarseEnviada()
        ' Makes sure settings with a warehouse exist before they are read and changed.
        Servicio.Almacen()
        Dim Parametros As DataSet = Servicio.Tablas("GetParametrizacionSelectAll")
        Servicio.Fila(Parametros.Tables("Principal"), "Numero", "U26")
        ' Sets the limit 26 above the dollar rate, so the check below works whatever rate is
        ' stored. For example, a rate of 40 gives 66.
        Parametros.Tables("Principal").Rows(0)("MontoMaxBeneficioPagoE") = CDec(Parametros.Tables("Principal").Rows(0)("TasaDolar")) + 26D
        Assert.Equal("SUCCESSFULL", Servicio.Llamar("CreateUpdateParametrizaciones", "Usuario", "U26", "DatosParametrizacion", Parametros).Value)
        Dim Leidos As DataRow = Servicio.Tablas("GetParametrizacionSelectAll").Tables("Principal").Rows(0)
        Assert.Equal(CDec(Leidos("TasaDolar")) + 26D, CDec(Leidos("MontoMaxBeneficioPagoE")))
        ' A save that fails on a warehouse keeps the warehouses saved before.
        Dim Almacenes As Integer = Parametros.Tables("Almacen").Rows.Count
        ' Dropping a column the warehouse save uses makes the save fail partway.
        Parametros.Tables("Almacen").Columns.Remove("NombreAlmacen")
        Assert.NotEqual("SUCCESSFULL", Servicio.Llamar("CreateUpdateParametrizaciones", "Usuario", "U26", "DatosParametrizacion", Parametros).Value)
        ' The warehouse count read back is unchanged from before the failed save.
        Assert.Equal(Almacenes, Servicio.Tablas("GetParametrizacionSelectAll").Tables("Almacen").Rows.Count)

        Assert.Equal("SUCCESSFULL", Servicio.Llamar("CreateUpdate_Auditori_TasaCambio", "datos",
            Tabla("TipoTasaCambio Fecha Tasa TasaAnterior ID_Usuario Usuario Hora", {"U26USD", Date.Today, 40.5D, 39D, "U26", "Ana", New TimeSpan(10, 30, 0)})).Value)
        Assert.Equal(40.5D, CDec(Filas("Get_Auditoria_TasaCambio", "FechaInicio", Date.Today, "FechaFin", Date.Today, "TipoTasa", "U26USD")(0)("Tasa")))

        Dim PorEnviar As DataSet = Servicio.Tablas("GetTasaPorEnviarConsolidado", "CodSucursal", "U26")
        Assert.Contains("U26USD", PorEnviar.Tables(0).Rows.Cast(Of DataRow).Select(Function(r) CStr(r("TipoTasaCambio"))))
        ' Rates pending for branch U26 are sent to the central office, which then lists them for
        ' the store to receive.
        Assert.Equal("SUCCESSFULL", Servicio.Llamar("InsertOrUpdateTasasCons", "datostasa", PorEnviar).Value)
        Dim Recibir As DataRowCollection = Filas("GetTasasPorRecibirTienda", "CodigoSucursal", "U26")
        Assert.Contains("U26USD", Recibir.Cast(Of DataRow).Select(Function(r) CStr(r("TipoTasaCambio"))))
        For Each Tasa As DataRow In Recibir
            ' Each received rate is marked as sent by its Id, which empties the store's pending
            ' list.
            Servicio.Llamar("UpdateEnviadoTasaCambioCons", "id", Tasa("Id"))
        Next
        Assert.Equal(0, Filas("GetTasasPorRecibirTienda", "CodigoSucursal", "U26").Count)
    End Sub

End Class
