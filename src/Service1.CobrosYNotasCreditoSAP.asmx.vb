Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Web.Script.Services

Imports SAPbobsCOM
Imports System.Data.SqlClient
Imports System.Data
Imports System.Drawing.Printing
Imports Newtonsoft.Json

Partial Public Class Service1
    Inherits System.Web.Services.WebService

    ' SAPFunctions

    <WebMethod(Description:="Recibe parametros y crea pagos en SAP B1")>
    Public Function CrearCobrosSAP(ByVal Cobro As DataSet, ByVal CodSucursal As Integer) As DataSet

        Dim ds As New DataSet
        Dim dsResultado As New DataSet
        Dim Cont As Integer
        Dim ErrCode As Long
        Dim ErrMsg As String
        Dim Serial As Long

        ' The result is one table with five string columns and, on every path, exactly one row.
        ' Resultado is "0" on success, the error code from GetLastError when posting fails, and
        ' "-1" when the connection fails or an exception is caught. Str gives non-negative codes a
        ' leading space.
        dsResultado.Tables.Add("0")
        dsResultado.Tables.Item(0).Columns.Add("Caja", Type.GetType("System.String"))
        dsResultado.Tables.Item(0).Columns.Add("Z", Type.GetType("System.String"))
        dsResultado.Tables.Item(0).Columns.Add("Resultado", Type.GetType("System.String"))
        dsResultado.Tables.Item(0).Columns.Add("Descripcion", Type.GetType("System.String"))
        dsResultado.Tables.Item(0).Columns.Add("Serial", Type.GetType("System.String"))


        Try

            ' ConnectToCompany prepares the shared oCompany used below. If it fails, the returned
            ' row holds the literal column names instead of data, and nothing in Cobro is read.
            conecta = ConnectToCompany()

            If conecta = True Then
                ' No se hace nada
            Else
                dsResultado.Tables.Item(0).Rows.Add("CAJA", "Z", "-1", "Error conectando a la compañia", "SERIAL")
                Return dsResultado
            End If

            Dim c As Integer = 0
            Dim pays As SAPbobsCOM.Payments
            Dim Com As String

            ' Customer, dates, remarks and Reference1 come only from row 0 of table 0. Later rows
            ' add amounts and accounts only, so every row is read as part of the same customer and
            ' the same NCorteZ.
            pays = oCompany.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oIncomingPayments)
            pays.ApplyVAT = BoYesNoEnum.tNO
            pays.CardCode = Cobro.Tables(0).Rows(0)("Cliente")
            ' The document currency is fixed here and is not taken from the input rows.
            pays.DocCurrency = "BsS"
            pays.DocDate = Cobro.Tables(0).Rows(0)("Fecha")
            pays.TaxDate = Cobro.Tables(0).Rows(0)("Fecha")
            pays.DocType = BoRcptTypes.rCustomer
            pays.Remarks = "Referencia POS: " & Cobro.Tables(0).Rows(0)("NCorteZ")
            pays.Reference1 = Cobro.Tables(0).Rows(0)("NCorteZ")

            pays.BPLID = CodSucursal

            ' SumaTial collects every amount posted in any payment form. It later becomes the
            ' total applied to the invoice. SumaEfe collects only the three cash-like types.
            Dim SumaEfe As Decimal = 0
            Dim SumaTC As Decimal = 0
            Dim SumaTial As Decimal = 0
            Dim SumaISLR As Decimal = 0
            Dim SumaITF As Decimal = 0

            'pago por tarjeta crédito
            For c = 0 To Cobro.Tables(0).Rows.Count - 1

                ' The three cash-like types compare through UCase, so their case does not matter.
                ' Each adds to the single CashSum, and CashAccount is overwritten each time, so
                ' the last matching row sets the account. Example: Efectivo 100 then Efectivo OM
                ' 50 gives CashSum 150, posted to the second row's CuentaSAP.
                If UCase(Cobro.Tables(0).Rows(c)("TipoCobro")) = UCase("Efectivo") Then
                    SumaEfe = SumaEfe + Cobro.Tables(0).Rows(c)("Monto")
                    pays.CashAccount = Cobro.Tables(0).Rows(c)("CuentaSAP")
                    pays.CashSum = SumaEfe
                    SumaTial = SumaTial + Cobro.Tables(0).Rows(c)("Monto")
                End If
                If UCase(Cobro.Tables(0).Rows(c)("TipoCobro")) = UCase("Efectivo OM") Then
                    SumaEfe = SumaEfe + Cobro.Tables(0).Rows(c)("Monto")
                    pays.CashAccount = Cobro.Tables(0).Rows(c)("CuentaSAP")
                    pays.CashSum = SumaEfe
                    SumaTial = SumaTial + Cobro.Tables(0).Rows(c)("Monto")
                End If
                If UCase(Cobro.Tables(0).Rows(c)("TipoCobro")) = UCase("Transferencia OM") Then
                    SumaEfe = SumaEfe + Cobro.Tables(0).Rows(c)("Monto")
                    pays.CashAccount = Cobro.Tables(0).Rows(c)("CuentaSAP")
                    pays.CashSum = SumaEfe
                    SumaTial = SumaTial + Cobro.Tables(0).Rows(c)("Monto")
                End If

                ' This comparison and the ones below are exact, with no UCase. A TipoCobro that
                ' differs only in case matches none of them and adds nothing to SumaTial.
                If Cobro.Tables(0).Rows(c)("TipoCobro") = "Transferencia" Then
                    ' Transfers are posted as credit-card lines. Each block fills the current line
                    ' of the collection and then calls Add to start the next, so all fields must
                    ' be set before Add.
                    pays.CreditCards.CardValidUntil = FormatoCadena("31-12-2099")
                    pays.CreditCards.CreditAcct = Cobro.Tables(0).Rows(c)("CuentaSAP")
                    pays.CreditCards.CreditSum = Cobro.Tables(0).Rows(c)("Monto")
                    pays.CreditCards.CreditCardNumber = "123456"
                    pays.CreditCards.CreditCard = 1
                    pays.CreditCards.CreditType = BoRcptCredTypes.cr_Regular
                    pays.CreditCards.FirstPaymentDue = Cobro.Tables(0).Rows(0)("Fecha")
                    pays.CreditCards.FirstPaymentSum = Cobro.Tables(0).Rows(c)("Monto")
                    pays.CreditCards.VoucherNum = Cobro.Tables(0).Rows(c)("NCorteZ")
                    pays.CreditCards.OwnerIdNum = "Transferencia"
                    pays.CreditCards.PaymentMethodCode = 1
                    SumaTial = SumaTial + Cobro.Tables(0).Rows(c)("Monto")
                    pays.CreditCards.Add()
                End If

                ' The four card and food-ticket types use MontoD instead of Monto, both for the
                ' posted line and for SumaTial.
                If Cobro.Tables(0).Rows(c)("TipoCobro") = "Tarjeta crédito" Or _
                   Cobro.Tables(0).Rows(c)("TipoCobro") = "Tarjeta débito" Or _
                   Cobro.Tables(0).Rows(c)("TipoCobro") = "Tarjeta alimentación" Or _
                   Cobro.Tables(0).Rows(c)("TipoCobro") = "Ticket alimentación" Then


                    pays.CreditCards.CardValidUntil = FormatoCadena("31-12-2099")
                    pays.CreditCards.CreditAcct = Cobro.Tables(0).Rows(c)("CuentaSAP")
                    pays.CreditCards.CreditSum = Cobro.Tables(0).Rows(c)("MontoD")
                    pays.CreditCards.CreditCardNumber = "123456"
                    pays.CreditCards.CreditCard = 1
                    pays.CreditCards.CreditType = BoRcptCredTypes.cr_Regular
                    pays.CreditCards.FirstPaymentDue = Cobro.Tables(0).Rows(0)("Fecha")
                    pays.CreditCards.FirstPaymentSum = Cobro.Tables(0).Rows(c)("MontoD")
                    pays.CreditCards.VoucherNum = Cobro.Tables(0).Rows(c)("NCorteZ")
                    pays.CreditCards.PaymentMethodCode = 1
                    SumaTial = SumaTial + Cobro.Tables(0).Rows(c)("MontoD")
                    pays.CreditCards.Add()

                End If

                ' A check line takes its amount from Monto and uses NCorteZ as the check number.
                ' Its due date comes from row 0.
                If Cobro.Tables(0).Rows(c)("TipoCobro") = "Cheque" Then

                    pays.Checks.CheckAccount = Cobro.Tables(0).Rows(c)("CuentaSAP")
                    pays.Checks.CheckSum = Cobro.Tables(0).Rows(c)("Monto")
                    pays.Checks.BankCode = "BANESCO"
                    pays.Checks.CountryCode = "VE"
                    pays.Checks.DueDate = Cobro.Tables(0).Rows(0)("Fecha")
                    pays.Checks.CheckNumber = Cobro.Tables(0).Rows(c)("NCorteZ")
                    SumaTial = SumaTial + Cobro.Tables(0).Rows(c)("Monto")
                    pays.Checks.Add()

                End If

            Next c

            ' A second pass collects ISLR and ITF from the four card-type rows only. A value is
            ' added to its own total and to SumaTial only when it is positive. Example: card rows
            ' with ISLR 2 and 3 give SumaISLR 5 and raise SumaTial by 5.
            For Cont = 0 To Cobro.Tables(0).Rows.Count - 1

                If Cobro.Tables(0).Rows(Cont)("TipoCobro") = "Tarjeta crédito" Or _
                   Cobro.Tables(0).Rows(Cont)("TipoCobro") = "Tarjeta débito" Or _
                   Cobro.Tables(0).Rows(Cont)("TipoCobro") = "Tarjeta alimentación" Or _
                   Cobro.Tables(0).Rows(Cont)("TipoCobro") = "Ticket alimentación" Then

                    If Cobro.Tables(0).Rows(Cont)("ISLR") > 0 Then
                        SumaISLR = SumaISLR + Cobro.Tables(0).Rows(Cont)("ISLR")
                        SumaTial = SumaTial + Cobro.Tables(0).Rows(Cont)("ISLR")
                    End If
                    If Cobro.Tables(0).Rows(Cont)("ITF") > 0 Then
                        SumaITF = SumaITF + Cobro.Tables(0).Rows(Cont)("ITF")
                        SumaTial = SumaTial + Cobro.Tables(0).Rows(Cont)("ITF")
                    End If
                End If
            Next Cont

            ' Each positive total becomes one more credit-card line with a fixed account and a
            ' fixed VoucherNum. A zero total adds no line.
            If SumaISLR > 0 Then
                pays.CreditCards.CardValidUntil = FormatoCadena("31-12-2099")
                pays.CreditCards.CreditAcct = "1.1.02.006"
                pays.CreditCards.CreditSum = SumaISLR
                pays.CreditCards.CreditCardNumber = "123456"
                pays.CreditCards.CreditCard = 1
                pays.CreditCards.CreditType = BoRcptCredTypes.cr_Regular
                pays.CreditCards.FirstPaymentDue = Cobro.Tables(0).Rows(0)("Fecha")
                pays.CreditCards.FirstPaymentSum = SumaISLR
                pays.CreditCards.VoucherNum = "ISLR"
                pays.CreditCards.PaymentMethodCode = 1
                pays.CreditCards.Add()
            End If

            If SumaITF > 0 Then
                pays.CreditCards.CardValidUntil = FormatoCadena("31-12-2099")
                pays.CreditCards.CreditAcct = "6.1.04.017"
                pays.CreditCards.CreditSum = SumaITF
                pays.CreditCards.CreditCardNumber = "123456"
                pays.CreditCards.CreditCard = 1
                pays.CreditCards.CreditType = BoRcptCredTypes.cr_Regular
                pays.CreditCards.FirstPaymentDue = Cobro.Tables(0).Rows(0)("Fecha")
                pays.CreditCards.FirstPaymentSum = SumaITF
                pays.CreditCards.VoucherNum = "COMISIONES"
                pays.CreditCards.PaymentMethodCode = 1
                pays.CreditCards.Add()
            End If

            ' The open invoice is found by customer and by NumAtCard "Corte Z: " plus NCorteZ.
            ' CrearNCVentasConsolidado writes the same format on credit notes. Single quotes are
            ' doubled so the values stay inside the SQL literals.
            oRecordSet = oCompany.GetBusinessObject(SAPbobsCOM.BoObjectTypes.BoRecordset)
            Dim sql As String = "Select DocEntry from OINV where CardCode = '" & Replace(Cobro.Tables(0).Rows(0)("Cliente").ToString(), "'", "''") & "' and DocStatus = 'O' and NumAtCard = '" & "Corte Z:" & " " & Replace(Cobro.Tables(0).Rows(0)("NCorteZ").ToString(), "'", "''") & "'"
            oRecordSet.DoQuery("Select DocEntry from OINV where CardCode = '" & Replace(Cobro.Tables(0).Rows(0)("Cliente").ToString(), "'", "''") & "' and DocStatus = 'O' and NumAtCard = '" & "Corte Z:" & " " & Replace(Cobro.Tables(0).Rows(0)("NCorteZ").ToString(), "'", "''") & "'")
            oRecordSet.MoveFirst()

            ' Only the first matching invoice's DocEntry is used, and the whole SumaTial is
            ' applied to that one invoice.
            pays.Invoices.DocEntry = oRecordSet.Fields.Item(0).Value
            pays.Invoices.DocLine() = 0
            pays.Invoices.InvoiceType = BoRcptInvTypes.it_Invoice
            ' Example: cash rows totalling 150, one card row with MontoD 200 and ISLR 5 give
            ' SumApplied 355. The ISLR amount is counted once in SumaTial and is also posted as
            ' its own line.
            pays.Invoices.SumApplied() = SumaTial

            pays.Invoices.Add()

            ' Add posts the payment. Any nonzero return is a failure whose code and text are read
            ' back through GetLastError.
            RETVAL = pays.Add()

            SumaTial = 0
            SumaITF = 0
            SumaISLR = 0

            If RETVAL <> 0 Then
                oCompany.GetLastError(ErrCode, ErrMsg)
                ' The Serial column is filled with CodApertura from row 0, next to the caja and
                ' the Z number.
                dsResultado.Tables.Item(0).Rows.Add(Cobro.Tables(0).Rows(0)("CodCaja"), Cobro.Tables(0).Rows(0)("NCorteZ"), Str(ErrCode), ErrMsg.ToString(), Cobro.Tables(0).Rows(0)("CodApertura"))
                Try : oCompany.Disconnect() : Catch ex As Exception : End Try
            Else
                dsResultado.Tables.Item(0).Rows.Add(Cobro.Tables(0).Rows(0)("CodCaja"), Cobro.Tables(0).Rows(0)("NCorteZ"), "0", "Cobro registrado", Cobro.Tables(0).Rows(0)("CodApertura"))
                Try : oCompany.Disconnect() : Catch ex As Exception : End Try
            End If

        Catch ex As Exception
            ' A caught exception gives Resultado "-1" and the full exception text. Caja and Z
            ' still come from row 0 of the input.
            Serial = -1
            dsResultado.Tables.Item(0).Rows.Add(Cobro.Tables(0).Rows(0)("CodCaja"), Cobro.Tables(0).Rows(0)("NCorteZ"), Str(Serial), ex.ToString(), "SERIAL")
        End Try

        Return dsResultado

    End Function

#Region "Notas de credito"
    ''' <summary>
    ''' Header values are read by position from row 0 of table 0: 0 customer, 2 date, 3 currency, 4
    ''' caja reference, 5 Z number, 6 serial. The three dates all take column 2.
    ''' </summary>
    <WebMethod(Description:="Recibe parametros y crea una Nota de credito en SAP B1")> _
    Public Function CrearNCVentasConsolidado(ByVal DatosFacturas As DataSet, ByVal CodSucursal As Integer) As DataSet

        Dim dsResultado As New DataSet
        Dim NC As SAPbobsCOM.Documents
        Dim c As Integer
        Dim ErrCode As Long
        Dim ErrMsg As String

        dsResultado.Tables.Add("1")
        dsResultado.Tables.Item(0).Columns.Add("Caja", Type.GetType("System.String"))
        dsResultado.Tables.Item(0).Columns.Add("Z", Type.GetType("System.String"))
        dsResultado.Tables.Item(0).Columns.Add("Resultado", Type.GetType("System.String"))
        dsResultado.Tables.Item(0).Columns.Add("Descripcion", Type.GetType("System.String"))
        dsResultado.Tables.Item(0).Columns.Add("Serial", Type.GetType("System.String"))

        ' When the connection fails, no input is read and the same placeholder row as in
        ' CrearCobrosSAP is returned.
        If ConnectToCompany() = True Then
            NC = oCompany.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oCreditNotes)
            NC.CardCode = DatosFacturas.Tables(0).Rows(0)(0)
            NC.DocType = SAPbobsCOM.BoDocumentTypes.dDocument_Items
            NC.HandWritten = SAPbobsCOM.BoYesNoEnum.tNO
            NC.Comments = "Referencia Caja POS: " & DatosFacturas.Tables(0).Rows(0)(4)
            NC.TaxDate = DatosFacturas.Tables(0).Rows(0)(2)
            NC.DocCurrency = DatosFacturas.Tables(0).Rows(0)(3)
            NC.NumAtCard = "Corte Z: " & DatosFacturas.Tables(0).Rows(0)(5)
            NC.DocDate = DatosFacturas.Tables(0).Rows(0)(2)
            NC.DocDueDate = DatosFacturas.Tables(0).Rows(0)(2)
            NC.BPL_IDAssignedToInvoice = CodSucursal

            ' Each row of table 1 becomes one item line. Its columns map as 0 item, 2 description,
            ' 3 quantity, 4 price, 5 tax code, 6 warehouse, 7 discount percent. Every line takes
            ' the header currency from column 3.
            For c = 0 To DatosFacturas.Tables(1).Rows.Count - 1
                NC.Lines.Currency = DatosFacturas.Tables(0).Rows(0)(3)
                NC.Lines.ItemCode = DatosFacturas.Tables(1).Rows(c)(0)
                NC.Lines.ItemDescription = DatosFacturas.Tables(1).Rows(c)(2)
                NC.Lines.Quantity = DatosFacturas.Tables(1).Rows(c)(3)
                NC.Lines.UnitPrice = DatosFacturas.Tables(1).Rows(c)(4)
                NC.Lines.DiscountPercent = DatosFacturas.Tables(1).Rows(c)(7)
                NC.Lines.TaxCode = DatosFacturas.Tables(1).Rows(c)(5)
                NC.Lines.TransactionType = SAPbobsCOM.BoTransactionTypeEnum.botrntComplete
                NC.Lines.UseBaseUnits = SAPbobsCOM.BoYesNoEnum.tYES
                NC.Lines.WTLiable = SAPbobsCOM.BoYesNoEnum.tNO
                NC.Lines.WarehouseCode = DatosFacturas.Tables(1).Rows(c)(6)
                NC.Lines.Add()
            Next

            ' The COM object is released right after Add. The error lookup that follows goes
            ' through oCompany, so it does not need NC.
            RETVAL = NC.Add

            'Liberar memoria del objeto factura
            If System.Runtime.InteropServices.Marshal.IsComObject(NC) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(NC)

            If RETVAL <> 0 Then
                ' Hubo error, enviar mensaje
                oCompany.GetLastError(ErrCode, ErrMsg)
                ' The result row matches the layout of CrearCobrosSAP. Caja, Z and Serial come
                ' from header columns 4, 5 and 6, and these are the values UpdateNCEnviadoSAP
                ' takes.
                dsResultado.Tables(0).Rows.Add(DatosFacturas.Tables(0).Rows(0)(4), DatosFacturas.Tables(0).Rows(0)(5), Str(ErrCode), ErrMsg.ToString, DatosFacturas.Tables(0).Rows(0)(6))
                ' Desconectar compañía
                Try : oCompany.Disconnect() : Catch ex As Exception : End Try
            Else
                ' Exitoso, lo debe decir
                dsResultado.Tables(0).Rows.Add(DatosFacturas.Tables(0).Rows(0)(4), DatosFacturas.Tables(0).Rows(0)(5), "0", "NC Procesada", DatosFacturas.Tables(0).Rows(0)(6))
                ' Desconectar compañía
                Try : oCompany.Disconnect() : Catch ex As Exception : End Try
            End If
        Else
            dsResultado.Tables(0).Rows.Add("CAJA", "Z", "-1", "Error conectando a la compañia", "SERIAL")
        End If

        ' Desconectar compañía
        Try : oCompany.Disconnect() : Catch ex As Exception : End Try

        Return dsResultado

    End Function

    ''' <summary>
    ''' Marks a credit note as sent, keyed by Caja, Z and Serial. It returns "SUCCESSFULL" only when
    ''' the procedure reports at least one affected row. Otherwise it returns "UNSUCCESSFULL", or
    ''' the exception message if anything throws.
    ''' </summary>
    <WebMethod(Description:="Actualiza existencia")> _
    Public Function UpdateNCEnviadoSAP(ByVal Caja As String, ByVal Z As String, ByVal Serial As String) As String

        Dim cn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim ValorRetorno As String

        Try

            cn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString

            cmd.Connection = cn
            cmd.CommandText = "NORVALOR_UPDATE_NCHDREnviadoSAP"
            cmd.CommandType = CommandType.StoredProcedure

            cmd.Parameters.Add("@Caja", SqlDbType.NVarChar).Value = Caja
            cmd.Parameters.Add("@Z", SqlDbType.NVarChar).Value = Z
            cmd.Parameters.Add("@Serial", SqlDbType.NVarChar).Value = Serial


            cmd.Connection.Open()

            If cmd.ExecuteNonQuery > 0 Then

                ValorRetorno = "SUCCESSFULL"
            Else

                ValorRetorno = "UNSUCCESSFULL"

            End If

        Catch ex As Exception

            ValorRetorno = ex.Message

        Finally
            ' Dispose also closes the connection, so no separate Close is needed on either path.
            cn.Dispose()
        End Try

        Return ValorRetorno

    End Function

#End Region

End Class
