Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Web
Imports System.IO
Imports System.Data.SqlTypes
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Web.Mail
Imports System.Xml.XPath
Imports System.Xml.Xsl
Imports Newtonsoft.Json
Imports System.Runtime.Serialization.Formatters.Binary

Partial Public Class Service1
    Inherits System.Web.Services.WebService

    ''' <summary>
    ''' Builds one SAP Business One A/R invoice through the DI API from a two-table DataSet and
    ''' reports the outcome as a single result row. Table 0 row 0 is the header, read by position: 0
    ''' customer code, 2 date, 3 currency, 4 register reference, 5 Z cut number, 6 echoed into the
    ''' Serial column. Table 1 holds one row per invoice line. Resultado is "0" when SAP accepted
    ''' the document and SAP's error code otherwise. An exception anywhere in the body produces a
    ''' row whose five columns all hold the exception text.
    ''' </summary>
    <WebMethod(Description:="Recibe parametros y crea factura en SAP B1")>
    Public Function CrearFacturasVentasConsolidadoPreliminar(DatosFacturas As DataSet,
                                                        CodSucursal As Integer) As DataSet
        'Crea una Factura de Ventas.
        Dim DSResultado As New DataSet
        ' COM document object created from the shared company connection; it is released right
        ' after Add, so it must not be used past that point.
        Dim objFactura As SAPbobsCOM.Documents
        Dim rFac As Integer
        ' Both error variables are only filled, by reference, when GetLastError is called after a
        ' failed Add.
        Dim ErrCode As Long
        Dim ErrMsg As String

        Try
            ' Five string columns in a fixed order. CrearFacturasVentasCredito returns the same
            ' layout, so callers can read both results the same way.
            DSResultado.Tables.Add("1")
            DSResultado.Tables(0).Columns.Add("Caja", Type.GetType("System.String"))
            DSResultado.Tables(0).Columns.Add("Z", Type.GetType("System.String"))
            DSResultado.Tables(0).Columns.Add("Resultado", Type.GetType("System.String"))
            DSResultado.Tables(0).Columns.Add("Descripcion", Type.GetType("System.String"))
            DSResultado.Tables(0).Columns.Add("Serial", Type.GetType("System.String"))

            ' ConnectToCompany prepares the shared oCompany that every SAP call below uses. When
            ' it returns False, no SAP object is created and a placeholder row with Resultado "-1"
            ' is returned.
            If (ConnectToCompany()) Then
                objFactura = oCompany.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oInvoices)
                ' Header fields are read by column position, so reordering the columns in the
                ' incoming DataSet silently changes which value becomes the customer, currency or
                ' date.
                objFactura.CardCode = DatosFacturas.Tables(0).Rows(0).Item(0)
                objFactura.DocType = SAPbobsCOM.BoDocumentTypes.dDocument_Items
                objFactura.HandWritten = SAPbobsCOM.BoYesNoEnum.tNO
                objFactura.Comments = "Referencia Caja POS: " & DatosFacturas.Tables(0).Rows(0).Item(4)
                ' Header column 2 feeds TaxDate, DocDate and DocDueDate alike, so the invoice
                ' falls due on the day it is dated.
                objFactura.TaxDate = DatosFacturas.Tables(0).Rows(0).Item(2)
                objFactura.DocCurrency = DatosFacturas.Tables(0).Rows(0).Item(3)
                objFactura.NumAtCard = "Corte Z: " & DatosFacturas.Tables(0).Rows(0).Item(5)
                objFactura.DocDate = DatosFacturas.Tables(0).Rows(0).Item(2)
                objFactura.DocDueDate = DatosFacturas.Tables(0).Rows(0).Item(2)
                objFactura.BPL_IDAssignedToInvoice = CodSucursal

                ' Each row fills the current line and then calls Lines.Add. With zero rows in
                ' table 1, no line field is set before Add is called on the document.
                For rFac = 0 To DatosFacturas.Tables(1).Rows.Count - 1
                    ' Every line is given the header currency, so the line currency and
                    ' DocCurrency always match.
                    objFactura.Lines.Currency = DatosFacturas.Tables(0).Rows(0).Item(3)
                    ' Line columns by position: 0 item code, 2 description, 3 quantity, 4 unit
                    ' price, 5 tax code, 6 warehouse, 8 discount percent. Columns 1 and 7 are
                    ' never read.
                    objFactura.Lines.ItemCode = DatosFacturas.Tables(1).Rows(rFac).Item(0)
                    objFactura.Lines.ItemDescription = DatosFacturas.Tables(1).Rows(rFac).Item(2)
                    objFactura.Lines.Quantity = DatosFacturas.Tables(1).Rows(rFac).Item(3)
                    objFactura.Lines.DiscountPercent = DatosFacturas.Tables(1).Rows(rFac).Item(8)
                    objFactura.Lines.UnitPrice = DatosFacturas.Tables(1).Rows(rFac).Item(4)
                    objFactura.Lines.TaxCode = DatosFacturas.Tables(1).Rows(rFac).Item(5)
                    ' These three flags are fixed for every line and do not come from the input.
                    objFactura.Lines.TransactionType = SAPbobsCOM.BoTransactionTypeEnum.botrntComplete
                    objFactura.Lines.UseBaseUnits = SAPbobsCOM.BoYesNoEnum.tYES
                    objFactura.Lines.WTLiable = SAPbobsCOM.BoYesNoEnum.tNO
                    objFactura.Lines.WarehouseCode = DatosFacturas.Tables(1).Rows(rFac).Item(6)
                    ' Lines.Add moves the cursor to a new blank line, so the next iteration writes
                    ' a new line instead of overwriting this one.
                    objFactura.Lines.Add()
                Next

                ' RETVAL is shared state of the class, not a local. Add returns 0 when the
                ' document is created and a non-zero value when SAP rejects it.
                RETVAL = objFactura.Add
                ' Releasing the document before reading the error is possible because GetLastError
                ' is called on oCompany, not on objFactura.
                If Runtime.InteropServices.Marshal.IsComObject(objFactura) Then Runtime.InteropServices.Marshal.ReleaseComObject(objFactura)

                If RETVAL <> 0 Then
                    oCompany.GetLastError(ErrCode, ErrMsg)
                    ' Str keeps a leading sign position, so an error code of 5 becomes " 5" and
                    ' -10 becomes "-10" in the Resultado column.
                    DSResultado.Tables(0).Rows.Add(DatosFacturas.Tables(0).Rows(0).Item(4), DatosFacturas.Tables(0).Rows(0).Item(5), Str(ErrCode), ErrMsg.ToString, DatosFacturas.Tables(0).Rows(0).Item(6))
                    Try
                        ' Any error from Disconnect is swallowed so that it cannot replace the
                        ' result row that was just added.
                        oCompany.Disconnect()
                    Catch ex As Exception
                    End Try
                Else
                    DSResultado.Tables(0).Rows.Add(DatosFacturas.Tables(0).Rows(0).Item(4), DatosFacturas.Tables(0).Rows(0).Item(5), "0", "Factura Procesada", DatosFacturas.Tables(0).Rows(0).Item(6))
                    Try
                        oCompany.Disconnect()
                    Catch ex As Exception
                    End Try
                End If
            Else
                ' Literal placeholders fill the row here instead of the input's register and Z
                ' values, because nothing was sent to SAP.
                DSResultado.Tables(0).Rows.Add("CAJA", "Z", "-1", "Error conectando a la compañia", "SERIAL")
            End If

            ' This Disconnect runs on every path that reaches it, including after the branch
            ' disconnects above. Any error it raises is discarded.
            Try
                oCompany.Disconnect()
            Catch ex As Exception
            End Try

        Catch ex As Exception
            ' The exception text is written to all five columns, so whichever column a caller
            ' reads shows the cause.
            DSResultado.Tables(0).Rows.Add(ex.ToString, ex.ToString, ex.ToString, ex.ToString, ex.ToString)
        End Try

        Return DSResultado

    End Function

    ''' <summary>
    ''' Runs a stored procedure with the register, Z number and serial. It returns "SUCCESSFULL"
    ''' when at least one row was affected, "UNSUCCESSFULL" when none were, and the exception
    ''' message on any failure. If the procedure suppresses row counts, ExecuteNonQuery returns -1,
    ''' and that also yields "UNSUCCESSFULL".
    ''' </summary>
    <WebMethod(Description:="Actualiza existencia")>
    Public Function UpdateFacturaEnviadoASAP(Caja As String,
                                            Z As String,
                                            Serial As String) As String

        Dim Conn As New SqlConnection
        Dim Cmd As New SqlCommand

        Try

            Conn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
            Cmd.Connection = Conn

            Cmd.CommandText = "NORVALOR_UPDATE_FACTURAHDREnviadoSAP"
            Cmd.CommandType = CommandType.StoredProcedure
            Cmd.Parameters.Add("@Caja", SqlDbType.NVarChar).Value = Caja
            Cmd.Parameters.Add("@Z", SqlDbType.NVarChar).Value = Z
            Cmd.Parameters.Add("@Serial", SqlDbType.NVarChar).Value = Serial

            ' Opened explicitly because ExecuteNonQuery, unlike a data adapter's Fill, needs an
            ' open connection.
            Cmd.Connection.Open()

            If Cmd.ExecuteNonQuery > 0 Then
                Return "SUCCESSFULL"
            Else
                Return "UNSUCCESSFULL"
            End If

        Catch ex As Exception
            Return ex.Message
        Finally
            ' Finally disposes the connection on every path, including both early returns and the
            ' error return.
            Conn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Creates or updates the SAP business partner identified by the header's CodCliente and then
    ''' adds an invoice for it. Header and lines are read mostly by column name. The invoice is
    ''' attempted whatever the outcome of the partner step. The result row echoes CodCaja, NCorteZ
    ''' and the header's Error column. Only the partner step and the Disconnect calls are wrapped in
    ''' Try here, so other exceptions reach the web-service caller.
    ''' </summary>
    <WebMethod(Description:="Recibe parametros y crea factura en SAP B1")>
    Public Function CrearFacturasVentasCredito(DatosFacturas As DataSet,
                                                        CodSucursal As Integer) As DataSet
        'Crea una Factura de Ventas.
        Dim DSResultado As New DataSet
        DSResultado.Tables.Add("1")
        DSResultado.Tables(0).Columns.Add("Caja", Type.GetType("System.String"))
        DSResultado.Tables(0).Columns.Add("Z", Type.GetType("System.String"))
        DSResultado.Tables(0).Columns.Add("Resultado", Type.GetType("System.String"))
        DSResultado.Tables(0).Columns.Add("Descripcion", Type.GetType("System.String"))
        DSResultado.Tables(0).Columns.Add("Serial", Type.GetType("System.String"))
        Dim objFactura As SAPbobsCOM.Documents
        Dim Cliente As SAPbobsCOM.BusinessPartners

        ' On a failed connection, neither the partner nor the invoice is touched and a placeholder
        ' row with "-1" is returned.
        If (ConnectToCompany()) Then

            'Crea o actualiza el cliente antes de la factura
            Try
                Cliente = oCompany.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oBusinessPartners)
                ' GetByKey loads an existing partner into Cliente and returns True. On False, the
                ' same object is reused to add a new partner with that code.
                If (Cliente.GetByKey(DatosFacturas.Tables(0).Rows(0)("CodCliente"))) Then
                    'Actualizar
                    Cliente.CardName = DatosFacturas.Tables(0).Rows(0)("NomCliente")
                    Cliente.CardType = SAPbobsCOM.BoCardTypes.cCustomer
                    ' The tax ID is set to the same value as the card code.
                    Cliente.FederalTaxID = DatosFacturas.Tables(0).Rows(0)("CodCliente")
                    Cliente.Address = DatosFacturas.Tables(0).Rows(0)("Direccion")
                    ' The currency is a fixed literal here, whereas CrearActualizarClientes takes
                    ' it from the parameter table.
                    Cliente.Currency = "BSS"
                    Cliente.SubjectToWithholdingTax = SAPbobsCOM.BoYesNoEnum.tNO
                    RETVAL = Cliente.Update()
                    If RETVAL <> 0 Then
                        Dim ErrCode As Long
                        Dim ErrMsg As String
                        ' The error code and message are fetched here but not added to the result,
                        ' so a failed partner step leaves no trace in the returned row.
                        oCompany.GetLastError(ErrCode, ErrMsg)
                    Else
                    End If
                Else
                    'Crear 
                    Cliente.CardCode = DatosFacturas.Tables(0).Rows(0)("CodCliente")
                    Cliente.CardName = DatosFacturas.Tables(0).Rows(0)("NomCliente")
                    Cliente.CardType = SAPbobsCOM.BoCardTypes.cCustomer
                    Cliente.FederalTaxID = DatosFacturas.Tables(0).Rows(0)("CodCliente")
                    Cliente.Address = DatosFacturas.Tables(0).Rows(0)("Direccion")
                    Cliente.Currency = "BSS"
                    Cliente.SubjectToWithholdingTax = SAPbobsCOM.BoYesNoEnum.tNO
                    RETVAL = Cliente.Add()
                    If RETVAL <> 0 Then
                        Dim ErrCode As Long
                        Dim ErrMsg As String
                        oCompany.GetLastError(ErrCode, ErrMsg)
                    Else
                    End If
                End If
            Catch ex As Exception
            End Try

            ' The invoice is built on the same shared oCompany, after the partner step has either
            ' succeeded or been skipped.
            objFactura = oCompany.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oInvoices)
            ' Uses the same CodCliente as the partner step, so the invoice belongs to the partner
            ' that was just created or updated.
            objFactura.CardCode = DatosFacturas.Tables(0).Rows(0)("CodCliente")
            objFactura.DocType = SAPbobsCOM.BoDocumentTypes.dDocument_Items
            objFactura.HandWritten = SAPbobsCOM.BoYesNoEnum.tNO
            ' This line mixes positional and named access: column 0 goes into the comment, and
            ' column 2 provides all three dates.
            objFactura.Comments = "Referencia POS: " & DatosFacturas.Tables(0).Rows(0).Item(0)
            objFactura.TaxDate = DatosFacturas.Tables(0).Rows(0).Item(2)
            objFactura.DocCurrency = DatosFacturas.Tables(0).Rows(0)("CodigoMoneda")
            ' NumAtCard receives the register name, whereas the consolidated method puts the Z cut
            ' there.
            objFactura.NumAtCard = DatosFacturas.Tables(0).Rows(0)("NomCaja")
            objFactura.DocDate = DatosFacturas.Tables(0).Rows(0).Item(2)
            objFactura.DocDueDate = DatosFacturas.Tables(0).Rows(0).Item(2)
            objFactura.BPL_IDAssignedToInvoice = CodSucursal 'Id de la Tienda

            ' Line fields: positions 2 item, 3 description, 4 quantity, 5 unit price, 6 discount;
            ' tax code and warehouse are read by column name.
            For rFac As Integer = 0 To DatosFacturas.Tables(1).Rows.Count - 1

                objFactura.Lines.Currency = DatosFacturas.Tables(0).Rows(0)("CodigoMoneda")
                objFactura.Lines.ItemCode = DatosFacturas.Tables(1).Rows(rFac).Item(2)
                objFactura.Lines.ItemDescription = DatosFacturas.Tables(1).Rows(rFac).Item(3)
                objFactura.Lines.Quantity = DatosFacturas.Tables(1).Rows(rFac).Item(4)
                objFactura.Lines.UnitPrice = DatosFacturas.Tables(1).Rows(rFac).Item(5)
                objFactura.Lines.DiscountPercent = DatosFacturas.Tables(1).Rows(rFac).Item(6)
                objFactura.Lines.TaxCode = DatosFacturas.Tables(1).Rows(rFac)("CodImpuesto")
                objFactura.Lines.TransactionType = SAPbobsCOM.BoTransactionTypeEnum.botrntComplete
                objFactura.Lines.UseBaseUnits = SAPbobsCOM.BoYesNoEnum.tYES
                objFactura.Lines.WTLiable = SAPbobsCOM.BoYesNoEnum.tNO
                objFactura.Lines.WarehouseCode = DatosFacturas.Tables(1).Rows(rFac)("CodigoAlmacen")

                objFactura.Lines.Add()
            Next

            ' Add returns 0 on success and non-zero on rejection, as in the consolidated method.
            RETVAL = objFactura.Add
            If Runtime.InteropServices.Marshal.IsComObject(objFactura) Then Runtime.InteropServices.Marshal.ReleaseComObject(objFactura)

            If RETVAL <> 0 Then
                Dim ErrCode As Long
                Dim ErrMsg As String
                oCompany.GetLastError(ErrCode, ErrMsg)
                ' The Serial column of the result receives the value of the header's Error column,
                ' not an SAP value.
                DSResultado.Tables(0).Rows.Add(DatosFacturas.Tables(0).Rows(0)("CodCaja"), DatosFacturas.Tables(0).Rows(0)("NCorteZ"), Str(ErrCode), ErrMsg.ToString, DatosFacturas.Tables(0).Rows(0)("Error"))
                Try
                    oCompany.Disconnect()
                Catch ex As Exception
                End Try
            Else
                DSResultado.Tables(0).Rows.Add(DatosFacturas.Tables(0).Rows(0)("CodCaja"), DatosFacturas.Tables(0).Rows(0)("NCorteZ"), "0", "Factura Procesada", DatosFacturas.Tables(0).Rows(0)("Error"))
                Try
                    oCompany.Disconnect()
                Catch ex As Exception
                End Try
            End If

        Else
            ' This is the same placeholder row as in the consolidated method, so callers can
            ' detect a connection failure the same way.
            DSResultado.Tables(0).Rows.Add("CAJA", "Z", "-1", "Error conectando a la compañia", "SERIAL")
        End If

        ' Runs on both paths; it may disconnect an already disconnected company, and any error is
        ' ignored.
        Try
            oCompany.Disconnect()
        Catch ex As Exception
        End Try

        Return DSResultado

    End Function

    ''' <summary>
    ''' Runs a stored procedure with the register code and a date range and returns every result set
    ''' it produces, one DataTable each. Fill opens and closes the connection on its own because the
    ''' connection starts closed. Exceptions propagate to the caller.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Maestra apertura caja, Recibe como Parametro Id. de la apertura")>
    Public Function GetListadoFacturasPorEnviarSAPCredito(Caja As String,
                                                    FechaInicio As DateTime,
                                                    FechaFin As DateTime) As DataSet

        Dim Conn As New SqlConnection
        Dim Cmd As New SqlCommand
        Dim Da As New SqlDataAdapter
        Dim Ds As New DataSet

        Conn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        Cmd.Connection = Conn

        Cmd.CommandText = "sp_NORVALOR_FACTURASSAP_PORENVIARCredito"
        Cmd.CommandType = CommandType.StoredProcedure
        Cmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = Caja
        Cmd.Parameters.Add("@FechaInicio", SqlDbType.DateTime).Value = FechaInicio
        Cmd.Parameters.Add("@FechaFin", SqlDbType.DateTime).Value = FechaFin

        Da.SelectCommand = Cmd
        Da.Fill(Ds)

        ' Fill has already closed the connection; Close is harmless on a closed connection, and
        ' Dispose releases it.
        Cmd.Connection.Close()
        Cmd.Connection.Dispose()

        Return Ds

    End Function

    ''' <summary>
    ''' Loads the parameter table and the client rows for CodCliente, connects to SAP, and then
    ''' creates or updates a business partner for each client row. The outcome is written into that
    ''' row's Error column, and the same DataSet is returned. Every row uses the CodCliente argument
    ''' as its SAP key, so when there are several rows, each one in turn writes to the same partner
    ''' and the last row's data remains.
    ''' </summary>
    <WebMethod(Description:="Recibe parametros y crea clientes en SAP B1")>
    Public Function CrearActualizarClientes(CodCliente As String) As DataSet

        Dim DatosParametros As New DataSet
        Dim DatosClientes As New DataSet

        ' Only table 0 row 0's CodMoneda is used, and only when a new partner is created.
        DatosParametros = ConsultarParametrizaciones()
        DatosClientes = GetClienteSelectModificado(CodCliente)
        Try
            ' conecta is shared state of the class rather than a local variable.
            conecta = ConnectToCompany()

            ' The success branch is empty. On failure, every row gets the connection message and
            ' the method returns early.
            If conecta Then
            Else
                For i As Integer = 0 To DatosClientes.Tables(0).Rows.Count - 1
                    DatosClientes.Tables(0).Rows(i)("Error") = "Error conectando a la compañia en SAP B1"
                Next
                ' AcceptChanges marks the edited rows as Unchanged, so the returned DataSet
                ' carries the new Error values without pending modifications.
                DatosClientes.AcceptChanges()
                Return DatosClientes
            End If

            For h As Integer = 0 To DatosClientes.Tables(0).Rows.Count - 1

                ' The per-row Try means a failure on one row is recorded in that row and the loop
                ' moves on to the next.
                Try

                    Dim Cliente As SAPbobsCOM.BusinessPartners
                    Cliente = oCompany.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oBusinessPartners)
                    ' GetByKey returns True and loads the partner when the code exists. Otherwise
                    ' the object is used to add a new partner.
                    If (Cliente.GetByKey(CodCliente)) Then
                        'Actualizar
                        Cliente.CardName = DatosClientes.Tables(0).Rows(h)("NomCliente")
                        Cliente.CardType = SAPbobsCOM.BoCardTypes.cCustomer
                        Cliente.FederalTaxID = DatosClientes.Tables(0).Rows(h)("RifCliente")
                        Cliente.Phone1 = DatosClientes.Tables(0).Rows(h)("Telefono")
                        Cliente.Phone2 = DatosClientes.Tables(0).Rows(h)("Telefono1")
                        Cliente.Address = DatosClientes.Tables(0).Rows(h)("Direccion")
                        Cliente.EmailAddress = DatosClientes.Tables(0).Rows(h)("Correo")
                        ' An update changes the name, tax ID, phones, address and email only;
                        ' currency and withholding are set only on creation.
                        RETVAL = Cliente.Update()

                        If RETVAL <> 0 Then
                            Dim ErrCode As Long
                            Dim ErrMsg As String

                            oCompany.GetLastError(ErrCode, ErrMsg)

                            ' On an SAP failure the company is disconnected, with any error
                            ' ignored, before the error is written to the row.
                            Try
                                oCompany.Disconnect()
                            Catch ex As Exception
                            End Try
                            ' With code 10 and message "X", the row gets "Codigo de Error:
                            ' 10Descripción: X". Str supplies the extra space, and there is no
                            ' separator before Descripción.
                            DatosClientes.Tables(0).Rows(h)("Error") = "Codigo de Error: " & Str(ErrCode) & "Descripción: " & ErrMsg
                        Else
                            Try
                                DatosClientes.Tables(0).Rows(h)("Error") = "SUCCESSFULL"
                            Catch ex As Exception
                            End Try

                        End If
                    Else
                        'Crear
                        Cliente.CardCode = CodCliente
                        Cliente.CardName = DatosClientes.Tables(0).Rows(h)("NomCliente")
                        Cliente.CardType = SAPbobsCOM.BoCardTypes.cCustomer
                        Cliente.FederalTaxID = DatosClientes.Tables(0).Rows(h)("RifCliente")
                        Cliente.Phone1 = DatosClientes.Tables(0).Rows(h)("Telefono")
                        Cliente.Phone2 = DatosClientes.Tables(0).Rows(h)("Telefono1")
                        Cliente.Address = DatosClientes.Tables(0).Rows(h)("Direccion")
                        Cliente.EmailAddress = DatosClientes.Tables(0).Rows(h)("Correo")
                        ' The new partner's currency comes from the first parameter row's
                        ' CodMoneda.
                        Cliente.Currency = DatosParametros.Tables(0).Rows(0)("CodMoneda")
                        Cliente.SubjectToWithholdingTax = SAPbobsCOM.BoYesNoEnum.tNO
                        RETVAL = Cliente.Add()

                        If RETVAL <> 0 Then
                            Dim ErrCode As Long
                            Dim ErrMsg As String

                            oCompany.GetLastError(ErrCode, ErrMsg)

                            Try
                                oCompany.Disconnect()
                            Catch ex As Exception
                            End Try
                            DatosClientes.Tables(0).Rows(h)("Error") = "Codigo de Error: " & Str(ErrCode) & "Descripción: " & ErrMsg

                        Else
                            Try
                                DatosClientes.Tables(0).Rows(h)("Error") = "SUCCESSFULL"
                            Catch ex As Exception
                            End Try

                        End If
                    End If
                Catch ex As Exception
                    ' Exceptions raised while handling a row are recorded with only the message
                    ' text.
                    DatosClientes.Tables(0).Rows(h)("Error") = "Codigo de Error: " & ex.Message

                End Try

            Next
            DatosClientes.AcceptChanges()

            Return DatosClientes

        Catch ex As Exception
            ' Reached when something outside the per-row Try throws, such as ConnectToCompany.
            ' Every row gets the same message.
            For h As Integer = 0 To DatosClientes.Tables(0).Rows.Count - 1
                DatosClientes.Tables(0).Rows(h)("Error") = ex.Message
            Next
            DatosClientes.AcceptChanges()
            Return DatosClientes
        End Try

    End Function

    ''' <summary>
    ''' Requests a fixed public web address and returns True if any response arrives and False on
    ''' any exception. Because GetResponse throws for HTTP error statuses and for timeouts, those
    ''' also yield False. No timeout is set, so the default request timeout applies.
    ''' </summary>
    <WebMethod(Description:="Verificar conexión a internet")>
    Public Function IsConnectionAvailable() As Boolean
        Dim objUrl As New System.Uri("http://www.google.com/")
        ' Setup WebRequest 
        Dim objWebReq As System.Net.WebRequest
        ' Create only builds the request; nothing goes over the network until GetResponse.
        objWebReq = System.Net.WebRequest.Create(objUrl)
        Dim objResp As System.Net.WebResponse
        Try
            ' Get Response 
            objResp = objWebReq.GetResponse
            '  close the Response 
            objResp.Close()
            objWebReq = Nothing
            Return True
        Catch ex As Exception
            ' Error, exit  and return False 
            objWebReq = Nothing
            Return False

        End Try

    End Function

    ''' <summary>
    ''' Turns a day-month-year string into year-month-day, accepting either "/" or "-" as the
    ''' separator. It pads a one-digit day or month with a zero, so "1/2/3" becomes "3-02-01". The
    ''' year is not padded. Input with fewer than three parts makes Str(2) throw, and the exception
    ''' text is returned in place of a date.
    ''' </summary>
    <WebMethod(Description:="Recibe parametros y crea clientes en SAP B1")>
    Public Function FormatoCadena(Fecha As String) As String

        Try

            Fecha = Replace(Fecha, "/", "-")
            ' This local array named Str hides Visual Basic's Str function inside this method.
            Dim Str() As String = Split(Fecha, "-")
            Dim Cadena As String
            ' IIf evaluates both branches, which is harmless here since both are plain string
            ' expressions.
            Cadena = Str(2) & "-" & IIf(Str(1).Length = 1, "0" & Str(1), Str(1)) & "-" & IIf(Str(0).Length = 1, "0" & Str(0), Str(0))

            Return Cadena

        Catch ex As Exception
            Return ex.ToString
        End Try

    End Function

    ''' <summary>
    ''' Reads the decimal and thousands separators from OADM in the SAP company database, using a
    ''' separate connection string. On an exception it returns Nothing, because execution falls out
    ''' of the empty Catch without a Return.
    ''' </summary>
    Private Function ConfiguracionDecimalSAP() As DataSet
        Try

            Dim Conn As New SqlConnection
            Dim Cmd As New SqlCommand
            Dim Da As New SqlDataAdapter
            Dim Ds As New DataSet

            Conn.ConnectionString = Globales.KLKPOS_ConnectionStringSAP
            Cmd.Connection = Conn
            ' No CommandType is set, so the default Text runs this literal query.
            Cmd.CommandText = "select DecSep, ThousSep from OADM"

            Da.SelectCommand = Cmd
            Da.Fill(Ds)

            Return Ds

        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Runs a parameterless stored procedure and returns all of its result sets. Fill manages
    ''' opening and closing; exceptions propagate.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con lista de factuas por integrar a SAP B1 MODELO 1 A 1")>
    Public Function GetListaFacturasHDRPorEnviarSAPB1_Individual() As DataSet

        Dim Conn As New SqlConnection
        Dim Cmd As New SqlCommand
        Dim Da As New SqlDataAdapter
        Dim Ds As New DataSet

        Conn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        Cmd.Connection = Conn

        Cmd.CommandText = "sp_NORVALOR_FACTURA_PORENVIAR_SAP_INDIVIDUAL"
        Cmd.CommandType = CommandType.StoredProcedure

        Da.SelectCommand = Cmd
        Da.Fill(Ds)

        Cmd.Connection.Close()
        Cmd.Connection.Dispose()

        Return Ds

    End Function
End Class
