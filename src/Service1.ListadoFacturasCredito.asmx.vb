Imports System.Web.Services
Imports System.Data.SqlClient

Partial Public Class Service1
    Inherits System.Web.Services.WebService

    ''' <summary>
    ''' Crear cobros SAP B1
    ''' </summary>
    <WebMethod(Description:="Recibe parametros y crea pagos en SAP B1")>
    Public Function CrearCobrosSAPCredito(ByVal Cobro As DataSet) As DataSet

        ' Only Tables(0).Rows(0)("CodMoneda") is read from these settings, and it becomes the
        ' payment's currency, so ConsultarParametrizaciones must return at least one row.
        Dim MisParamSys As DataSet = New DataSet  'Parametrizaciones de la compañia, ej. Moneda Local

        ' A single incoming-payment object collects every row of Cobro. It is posted once, by the
        ' Add near the end, so all the cash, transfer, card and check rows become one payment
        ' document.
        Dim oPayment As SAPbobsCOM.Payments
        Dim separadordecimal As String
        Dim separadormiles As String

        ' Dataset de Retorno
        Dim DataRetorno As DataSet = New DataSet
        ' The result table has five string columns. Callers read Resultado: "0" when the payment
        ' is registered, the SAP error code when Add fails, and "-1" when the connection fails or
        ' an exception is raised.
        DataRetorno.Tables.Add("1")
        DataRetorno.Tables(0).Columns.Add("Caja", Type.GetType("System.String"))
        DataRetorno.Tables(0).Columns.Add("Z", Type.GetType("System.String"))
        DataRetorno.Tables(0).Columns.Add("Resultado", Type.GetType("System.String"))
        DataRetorno.Tables(0).Columns.Add("Descripcion", Type.GetType("System.String"))
        DataRetorno.Tables(0).Columns.Add("Serial", Type.GetType("System.String"))

        Dim CodError As Long

        Try
            ' ConnectToCompany sets the shared oCompany that every later GetBusinessObject and
            ' GetLastError call uses, so it has to succeed before any business object is created.
            conecta = ConnectToCompany()

            If conecta = True Then

            Else
                ' This row is built from literal placeholders because Cobro has not been read yet
                ' at this point.
                DataRetorno.Tables(0).Rows.Add("CAJA", "Z", "-1", "Error conectando a la compañia", "SERIAL")
                Return DataRetorno
            End If

            Dim DataConfig As New DataSet
            Dim DecimalPos As New DataSet
            ' Both separators are read from the first row of this result, so an empty result
            ' throws at Rows(0) and the Catch block reports it.
            DecimalPos = ConfiguracionDecimalSAP()

            'Obtener Parametrizaciones y Definiciones de Sistema 
            MisParamSys = ConsultarParametrizaciones()

            separadordecimal = DecimalPos.Tables(0).Rows(0)("DecSep")
            separadormiles = DecimalPos.Tables(0).Rows(0)("ThousSep")

            Dim contador As Integer = 0

            'Crear Obj. Pagos Recibidos (Cliente Credito)
            oPayment = oCompany.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oIncomingPayments)

            ' Retornar textos del DS de parametros a variables
            oPayment.ApplyVAT = SAPbobsCOM.BoYesNoEnum.tNO
            ' The header fields come from the first row of Cobro only: client, date and the Z-cut
            ' number. Later rows add only their TipoCobro, Monto, CuentaSAP and NCorteZ. Late
            ' binding converts each DataRow value to the property's type.
            oPayment.CardCode = Cobro.Tables(0).Rows(0).Item("Cliente")
            oPayment.DocCurrency = MisParamSys.Tables(0).Rows(0).Item("CodMoneda")
            oPayment.DocDate = Cobro.Tables(0).Rows(0).Item("Fecha")
            oPayment.TaxDate = Cobro.Tables(0).Rows(0).Item("Fecha")
            oPayment.DocType = SAPbobsCOM.BoRcptTypes.rCustomer
            ' NCorteZ goes into both Remarks and Reference1. The same value is later used to find
            ' the invoice this payment settles.
            oPayment.Remarks = "Referencia POS: " & Cobro.Tables(0).Rows(0).Item("NCorteZ")
            oPayment.Reference1 = Cobro.Tables(0).Rows(0).Item("NCorteZ")

            ' Monto por Pago incializado
            Dim Efectivo As Decimal = 0
            Dim Transferencia As Decimal = 0
            ' TotalPagado adds the Monto of every row whose TipoCobro matches one of the handled
            ' labels, and becomes SumApplied on the invoice line. For example, cash 150 plus one
            ' card row of 200 gives 350. A row with any other TipoCobro adds nothing.
            Dim TotalPagado As Decimal = 0

            ' Cantidad de Pagos que Realizara
            Dim RegPag As Integer = Cobro.Tables(0).Rows.Count - 1

            ' Contabilizacion de Formas de Pagos discriminadas
            contador = 0
            While contador <= RegPag

                ' Each row is matched against fixed labels. The labels are all different, so a row
                ' falls into at most one of the blocks below.
                If Cobro.Tables(0).Rows(contador).Item("TipoCobro") = "Efectivo" Then
                    Efectivo = Efectivo + Cobro.Tables(0).Rows(contador).Item("Monto")
                    oPayment.CashAccount = Cobro.Tables(0).Rows(contador).Item("CuentaSAP")
                    oPayment.CashSum = Convert.ToDouble(Efectivo)
                    TotalPagado = TotalPagado + Cobro.Tables(0).Rows(contador).Item("Monto")
                End If

                If Cobro.Tables(0).Rows(contador).Item("TipoCobro") = "Transferencia" Then

                    oPayment.TransferAccount = Cobro.Tables(0).Rows(contador).Item("CuentaSAP")
                    Transferencia = Transferencia + Cobro.Tables(0).Rows(contador).Item("Monto")
                    oPayment.TransferSum = Convert.ToDouble(Transferencia)
                    ' TransferRealAmount receives only the current row's Monto, while TransferSum
                    ' holds the running total. TransferDate always comes from the first row's
                    ' Fecha.
                    oPayment.TransferRealAmount = Cobro.Tables(0).Rows(contador).Item("Monto")
                    oPayment.TransferDate = Cobro.Tables(0).Rows(0).Item("Fecha")
                    oPayment.TransferReference = Cobro.Tables(0).Rows(contador).Item("NCorteZ")
                    TotalPagado = TotalPagado + Cobro.Tables(0).Rows(contador).Item("Monto")

                End If

                ' Por Definir: Tarjeta de Credito, Mapear con tabla del Punto 
                ' Por Definir: Tarjeta de Debitos
                If Cobro.Tables(0).Rows(contador).Item("TipoCobro") = "Tarjeta crédito" _
                    Or Cobro.Tables(0).Rows(contador).Item("TipoCobro") = "Tarjeta débito" _
                    Or Cobro.Tables(0).Rows(contador).Item("TipoCobro") = "Tarjeta alimentación" _
                    Or Cobro.Tables(0).Rows(contador).Item("TipoCobro") = "Ticket alimentación" Then

                    ' Each card-type row fills the current CreditCards line, and the Add below
                    ' appends a new line for the next row, so every card row becomes its own line.
                    ' The expiry, card number, card code and payment method code are fixed values.
                    ' The amount, account and voucher come from the row.
                    oPayment.CreditCards.CardValidUntil = FormatoCadena("31-12-2099")
                    oPayment.CreditCards.CreditAcct = Cobro.Tables(0).Rows(contador).Item("CuentaSAP")
                    oPayment.CreditCards.CreditSum = Cobro.Tables(0).Rows(contador).Item("Monto")
                    oPayment.CreditCards.CreditCardNumber = "123456"
                    oPayment.CreditCards.CreditCard = 1
                    oPayment.CreditCards.CreditType = SAPbobsCOM.BoRcptCredTypes.cr_Regular
                    oPayment.CreditCards.FirstPaymentDue = Cobro.Tables(0).Rows(0).Item("Fecha")
                    oPayment.CreditCards.FirstPaymentSum = Cobro.Tables(0).Rows(contador).Item("Monto")
                    oPayment.CreditCards.VoucherNum = Cobro.Tables(0).Rows(contador).Item("NCorteZ")
                    oPayment.CreditCards.PaymentMethodCode = 1
                    TotalPagado = TotalPagado + Cobro.Tables(0).Rows(contador).Item("Monto")

                    ' This call has to come after every field of the line is set. Fields written
                    ' after it go to the newly added line.
                    oPayment.CreditCards.Add()

                End If

                ' Check rows follow the same fill-then-Add pattern as card rows. The bank and
                ' country are fixed, the check number is the row's NCorteZ, and the due date is
                ' the first row's Fecha.
                If Cobro.Tables(0).Rows(contador).Item("TipoCobro") = "Cheque" Then

                    oPayment.Checks.CheckAccount = Cobro.Tables(0).Rows(contador).Item("CuentaSAP")
                    oPayment.Checks.CheckSum = Cobro.Tables(0).Rows(contador).Item("Monto")
                    oPayment.Checks.BankCode = "BANESCO"
                    oPayment.Checks.CountryCode = "VE"
                    oPayment.Checks.DueDate = Cobro.Tables(0).Rows(0).Item("Fecha")
                    oPayment.Checks.CheckNumber = Cobro.Tables(0).Rows(contador).Item("NCorteZ")
                    TotalPagado = TotalPagado + Cobro.Tables(0).Rows(contador).Item("Monto")

                    oPayment.Checks.Add()

                End If

                contador = contador + 1

            End While

            ' This query finds the client's open invoice (DocStatus 'O') whose NumAtCard is "Corte
            ' Z: " followed by NCorteZ. For example, NCorteZ 123 matches NumAtCard 'Corte Z: 123'.
            ' Single quotes in the values are doubled, so a value such as O'Neil stays inside its
            ' SQL literal.
            oRecordSet = oCompany.GetBusinessObject(SAPbobsCOM.BoObjectTypes.BoRecordset)
            oRecordSet.DoQuery("Select DocEntry from OINV where CardCode = '" & Cobro.Tables(0).Rows(0).Item("Cliente").ToString().Replace("'", "''") &
                                "' and DocStatus = 'O' and NumAtCard = '" & "Corte Z:" & " " & Cobro.Tables(0).Rows(0).Item("NCorteZ").ToString().Replace("'", "''") & "'")
            ' Only the first matching invoice is used, even when several are returned.
            oRecordSet.MoveFirst()

            ' This links the whole payment to one invoice and applies TotalPagado to it as a
            ' single amount.
            oPayment.Invoices.DocEntry = oRecordSet.Fields.Item(0).Value
            oPayment.Invoices.DocLine = 0
            oPayment.Invoices.InvoiceType = SAPbobsCOM.BoRcptInvTypes.it_Invoice
            oPayment.Invoices.SumApplied = TotalPagado
            oPayment.Invoices.Add()

            '******************* Agrega el pago *****************************
            Dim conterror As Long
            Dim errMsgC As String

            ' RETVAL is shared state. A non-zero value means SAP rejected the document, and
            ' GetLastError then supplies the code and message.
            RETVAL = oPayment.Add

            TotalPagado = 0

            If (RETVAL <> 0) Then
                Dim conteoerrC As Integer
                oCompany.GetLastError(conteoerrC, errMsgC)
                conterror = conteoerrC

                ' Str leaves a leading space on non-negative numbers. Str(-5) gives "-5", but
                ' Str(5) gives " 5".
                DataRetorno.Tables(0).Rows.Add(Cobro.Tables(0).Rows(0).Item("CodCaja"), Cobro.Tables(0).Rows(0).Item("NCorteZ"), Str(conterror), errMsgC.ToString(), Cobro.Tables(0).Rows(0).Item("CodApertura"))

            Else
                DataRetorno.Tables(0).Rows.Add(Cobro.Tables(0).Rows(0).Item("CodCaja"), Cobro.Tables(0).Rows(0).Item("NCorteZ"), "0", "Cobro registrado", Cobro.Tables(0).Rows(0).Item("CodApertura"))
            End If

        Catch ex As Exception
            ' Any exception from connecting, reading Cobro or building the payment ends up here
            ' and is reported as -1 with the full exception text.
            CodError = -1
            ' This line also reads Cobro's first row, so if Cobro has no rows it throws again and
            ' the exception leaves the web method.
            DataRetorno.Tables(0).Rows.Add(Cobro.Tables(0).Rows(0).Item("CodCaja"), Cobro.Tables(0).Rows(0).Item("NCorteZ"), Str(CodError), ex.ToString(), "SERIAL")

        End Try

        Return DataRetorno

    End Function


    ''' <summary>
    ''' CrearAsientoSAP posts two journal entries for each row of Cobro.Tables(1), labelled bank
    ''' commissions and ISLR commissions. Each entry debits the row's CuentaSAP and credits
    ''' Globales.CuentaITF by the row's Monto, and the header dates and references come from the
    ''' first row of Tables(0). A row is added to the result only when a posting fails or an
    ''' exception occurs, so an empty result means every entry was posted.
    ''' </summary>
    <WebMethod(Description:="Recibe parametros y crea pagos en SAP B1")>
    Public Function CrearAsientoSAP(ByVal Cobro As DataSet) As DataSet

        ' This table has the same shape as the one CrearCobrosSAPCredito returns, so callers can
        ' read both the same way.
        Dim DataRetorno As DataSet = New DataSet
        DataRetorno.Tables.Add("1")
        DataRetorno.Tables(0).Columns.Add("Caja", Type.GetType("System.String"))
        DataRetorno.Tables(0).Columns.Add("Z", Type.GetType("System.String"))
        DataRetorno.Tables(0).Columns.Add("Resultado", Type.GetType("System.String"))
        DataRetorno.Tables(0).Columns.Add("Descripcion", Type.GetType("System.String"))
        DataRetorno.Tables(0).Columns.Add("Serial", Type.GetType("System.String"))

        Dim CodError As Long

        Try

            ' The connection sets the shared oCompany, which is needed before any journal entry
            ' object is created.
            conecta = ConnectToCompany()

            If conecta = True Then

            Else
                DataRetorno.Tables(0).Rows.Add("CAJA", "Z", "-1", "Error conectando a la compañia", "SERIAL")
                Return DataRetorno
            End If

            '***************  ITF  **********************************************

            Dim contador As Integer = 0
            Dim AsientoCuenta As SAPbobsCOM.JournalEntries
            ' i is the last row index of Tables(1). With zero rows both loops are skipped and an
            ' empty table is returned.
            Dim i As Integer = Cobro.Tables(1).Rows.Count - 1
            contador = 0

            While contador <= i

                ' A fresh object is created for each row, so each Tables(1) row becomes its own
                ' journal entry document.
                AsientoCuenta = oCompany.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oJournalEntries)

                AsientoCuenta.TaxDate = Cobro.Tables(0).Rows(0).Item("Fecha")
                AsientoCuenta.DueDate = Cobro.Tables(0).Rows(0).Item("Fecha")
                AsientoCuenta.ReferenceDate = Cobro.Tables(0).Rows(0).Item("Fecha")
                AsientoCuenta.Memo = "Comisiones Bancarias: " & Cobro.Tables(0).Rows(0).Item("NomCaja")
                AsientoCuenta.Reference = Cobro.Tables(0).Rows(0).Item("NomCaja")
                AsientoCuenta.Reference2 = Cobro.Tables(1).Rows(contador).Item("NCorteZ")

                'cuenta deudora
                AsientoCuenta.Lines.AccountCode = Cobro.Tables(1).Rows(contador).Item("CuentaSAP")
                AsientoCuenta.Lines.ContraAccount = Globales.CuentaITF
                AsientoCuenta.Lines.Credit = 0
                AsientoCuenta.Lines.Debit = Cobro.Tables(1).Rows(contador).Item("Monto")
                AsientoCuenta.Lines.DueDate = Cobro.Tables(0).Rows(0).Item("Fecha")
                AsientoCuenta.Lines.ReferenceDate1 = Cobro.Tables(0).Rows(0).Item("Fecha")
                AsientoCuenta.Lines.ShortName = Cobro.Tables(1).Rows(contador).Item("CuentaSAP")
                AsientoCuenta.Lines.TaxDate = Cobro.Tables(0).Rows(0).Item("Fecha")
                ' Lines.Add appends the second line, and SetCurrentLine(1) (a zero-based index)
                ' selects it. Without these two steps, the credit fields would overwrite the debit
                ' line.
                AsientoCuenta.Lines.Add()

                'Cuenta Acreedora
                AsientoCuenta.Lines.SetCurrentLine(1)
                AsientoCuenta.Lines.AccountCode = Globales.CuentaITF
                AsientoCuenta.Lines.ContraAccount = Cobro.Tables(1).Rows(contador).Item("CuentaSAP")
                AsientoCuenta.Lines.Credit = Cobro.Tables(1).Rows(contador).Item("Monto")
                AsientoCuenta.Lines.Debit = 0
                AsientoCuenta.Lines.DueDate = Cobro.Tables(0).Rows(0).Item("Fecha")
                AsientoCuenta.Lines.ReferenceDate1 = Cobro.Tables(0).Rows(0).Item("Fecha")
                AsientoCuenta.Lines.ShortName = Globales.CuentaITF
                AsientoCuenta.Lines.TaxDate = Cobro.Tables(0).Rows(0).Item("Fecha")
                ' RETVAL1 is shared state. A non-zero value means this entry was rejected.
                RETVAL1 = AsientoCuenta.Add

                ' The counter is advanced before the result is checked, so a rejected row does not
                ' stop the loop and later rows are still posted.
                contador = contador + 1

                If RETVAL1 <> 0 Then
                    Dim conteoerrC As Integer
                    Dim errMsgC As String
                    oCompany.GetLastError(conteoerrC, errMsgC)
                    Dim conterror As Long
                    conterror = conteoerrC
                    ' The failure row reads the NomCaja, NCorteZ and Error columns of Tables(0),
                    ' so those columns must exist for the failure to be reported here rather than
                    ' through the Catch block.
                    DataRetorno.Tables(0).Rows.Add(Cobro.Tables(0).Rows(0).Item("NomCaja"), Cobro.Tables(0).Rows(0).Item("NCorteZ"), Str(conterror), errMsgC.ToString(), Cobro.Tables(0).Rows(0).Item("Error"))
                Else
                End If

            End While

            '***************  Fin ITF   ******************************************

            '***************  Comision ISLR  *************************************

            Dim AsientoCuenta2 As SAPbobsCOM.JournalEntries

            ' This second loop walks the same Tables(1) rows again. It runs whatever the first
            ' loop's results were, so one row can have its first entry rejected and its second
            ' entry posted.
            Dim i2 As Integer = Cobro.Tables(1).Rows.Count - 1
            contador = 0

            While contador <= i2

                AsientoCuenta2 = oCompany.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oJournalEntries)

                AsientoCuenta2.TaxDate = Cobro.Tables(0).Rows(0).Item("Fecha")
                AsientoCuenta2.DueDate = Cobro.Tables(0).Rows(0).Item("Fecha")
                AsientoCuenta2.ReferenceDate = Cobro.Tables(0).Rows(0).Item("Fecha")
                ' Only the memo text differs from the first loop. The accounts, amounts, dates and
                ' references are set the same way.
                AsientoCuenta2.Memo = "Comisiones ISLR: " & Cobro.Tables(0).Rows(0).Item("NomCaja")
                AsientoCuenta2.Reference = Cobro.Tables(0).Rows(0).Item("NomCaja")
                AsientoCuenta2.Reference2 = Cobro.Tables(1).Rows(contador).Item("NCorteZ")

                'cuenta deudora
                AsientoCuenta2.Lines.AccountCode = Cobro.Tables(1).Rows(contador).Item("CuentaSAP")
                AsientoCuenta2.Lines.ContraAccount = Globales.CuentaITF
                AsientoCuenta2.Lines.Credit = 0
                AsientoCuenta2.Lines.Debit = Cobro.Tables(1).Rows(contador).Item("Monto")
                AsientoCuenta2.Lines.DueDate = Cobro.Tables(0).Rows(0).Item("Fecha")
                AsientoCuenta2.Lines.ReferenceDate1 = Cobro.Tables(0).Rows(0).Item("Fecha")
                AsientoCuenta2.Lines.ShortName = Cobro.Tables(1).Rows(contador).Item("CuentaSAP")
                AsientoCuenta2.Lines.TaxDate = Cobro.Tables(0).Rows(0).Item("Fecha")
                AsientoCuenta2.Lines.Add()

                'Cuenta Acreedora
                AsientoCuenta2.Lines.SetCurrentLine(1)
                AsientoCuenta2.Lines.AccountCode = Globales.CuentaITF
                AsientoCuenta2.Lines.ContraAccount = Cobro.Tables(1).Rows(contador).Item("CuentaSAP")
                AsientoCuenta2.Lines.Credit = Cobro.Tables(1).Rows(contador).Item("Monto")
                AsientoCuenta2.Lines.Debit = 0
                AsientoCuenta2.Lines.DueDate = Cobro.Tables(0).Rows(0).Item("Fecha")
                AsientoCuenta2.Lines.ReferenceDate1 = Cobro.Tables(0).Rows(0).Item("Fecha")
                AsientoCuenta2.Lines.ShortName = Globales.CuentaITF
                AsientoCuenta2.Lines.TaxDate = Cobro.Tables(0).Rows(0).Item("Fecha")
                ' Failures here add rows in the same format as the first loop, so the result can
                ' mix failures from both loops.
                RETVAL1 = AsientoCuenta2.Add

                contador = contador + 1

                If RETVAL1 <> 0 Then
                    Dim conteoerrC As Integer
                    Dim errMsgC As String
                    oCompany.GetLastError(conteoerrC, errMsgC)
                    Dim conterror As Long
                    conterror = conteoerrC
                    DataRetorno.Tables(0).Rows.Add(Cobro.Tables(0).Rows(0).Item("NomCaja"), Cobro.Tables(0).Rows(0).Item("NCorteZ"), Str(conterror), errMsgC.ToString(), Cobro.Tables(0).Rows(0).Item("Error"))
                Else

                End If

            End While

            '***************  Fin Comision ISLR  *********************************


        Catch ex As Exception
            ' Entries posted before the exception stay posted, and any failure rows already added
            ' are kept ahead of this one. Note that this row reads CodCaja, while the loop failure
            ' rows read NomCaja.
            CodError = -1
            DataRetorno.Tables(0).Rows.Add(Cobro.Tables(0).Rows(0).Item("CodCaja"), Cobro.Tables(0).Rows(0).Item("NCorteZ"), Str(CodError), ex.ToString(), "SERIAL")

        End Try

        Return DataRetorno

    End Function

    ''' <summary>
    ''' Runs a stored procedure over a date range and a branch. Fill adds one DataTable for each
    ''' result set the procedure returns, and it opens and closes the connection itself.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Maestra apertura caja, Recibe como Parametro Id. de la apertura")>
    Public Function GetListadoFacturasTodas(FechaInicio As DateTime, FechaFin As DateTime, Sucursal As String) As DataSet

        Dim Conecta As SqlConnection = New SqlConnection
        Dim Comando As SqlCommand = New SqlCommand
        Dim Adapter As SqlDataAdapter = New SqlDataAdapter
        Dim Data As DataSet = New DataSet

        Conecta.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        Comando.Connection = Conecta
        Comando.CommandText = "sp_NORVALOR_FACTURAHDR_SelectINFORMETodas"
        Comando.CommandType = CommandType.StoredProcedure

        ' The parameters are added with explicit SQL types, and their names have to match the
        ' procedure's declared parameter names.
        Comando.Parameters.Add("@FechaInicio", SqlDbType.DateTime).Value = FechaInicio
        Comando.Parameters.Add("@FechaFin ", SqlDbType.DateTime).Value = FechaFin
        Comando.Parameters.Add("@Sucursal ", SqlDbType.NVarChar).Value = Sucursal

        Adapter.SelectCommand = Comando
        Adapter.Fill(Data)

        ' The connection is already closed after Fill, so Dispose is what releases it.
        Comando.Connection.Close()
        Comando.Connection.Dispose()

        Return Data

    End Function

    ''' <summary>
    ''' Same pattern as GetListadoFacturasTodas, but the procedure is filtered by cash register code
    ''' and date range instead of by branch.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Maestra apertura caja, Recibe como Parametro Id. de la apertura")>
    Public Function GetListadoFacturasCredito(Caja As String, FechaInicio As DateTime, FechaFin As DateTime) As DataSet

        Dim Conecta As SqlConnection = New SqlConnection
        Dim Comando As SqlCommand = New SqlCommand
        Dim Adapter As SqlDataAdapter = New SqlDataAdapter
        Dim Data As DataSet = New DataSet

        Conecta.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        Comando.Connection = Conecta
        Comando.CommandText = "sp_NORVALOR_FACTURAHDR_SelectINFORMECredito"
        Comando.CommandType = CommandType.StoredProcedure

        Comando.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = Caja
        Comando.Parameters.Add("@FechaInicio", SqlDbType.DateTime).Value = FechaInicio
        Comando.Parameters.Add("@FechaFin ", SqlDbType.DateTime).Value = FechaFin

        Adapter.SelectCommand = Comando
        Adapter.Fill(Data)

        Comando.Connection.Close()
        Comando.Connection.Dispose()

        Return Data

    End Function

    ''' <summary>
    ''' Takes the same parameters as GetListadoFacturasCredito and differs only in the stored
    ''' procedure it runs.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Maestra apertura caja, Recibe como Parametro Id. de la apertura")>
    Public Function GetListadoFacturasCreditoNew(Caja As String, FechaInicio As DateTime, FechaFin As DateTime) As DataSet

        Dim Conecta As SqlConnection = New SqlConnection
        Dim Comando As SqlCommand = New SqlCommand
        Dim Adapter As SqlDataAdapter = New SqlDataAdapter
        Dim Data As DataSet = New DataSet

        Conecta.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        Comando.Connection = Conecta
        Comando.CommandText = "sp_NORVALOR_FACTURAHDR_SelectINFORMECredito_New"
        Comando.CommandType = CommandType.StoredProcedure

        Comando.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = Caja
        Comando.Parameters.Add("@FechaInicio", SqlDbType.DateTime).Value = FechaInicio
        Comando.Parameters.Add("@FechaFin ", SqlDbType.DateTime).Value = FechaFin

        Adapter.SelectCommand = Comando
        Adapter.Fill(Data)

        Comando.Connection.Close()
        Comando.Connection.Dispose()

        Return Data

    End Function

    ''' <summary>
    ''' Credit invoice listing for every cash register, filtered only by the date range.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Maestra apertura caja, Recibe como Parametro Id. de la apertura")>
    Public Function GetListadoFacturasCreditoTodas(FechaInicio As DateTime, FechaFin As DateTime) As DataSet

        Dim Conecta As SqlConnection = New SqlConnection
        Dim Comando As SqlCommand = New SqlCommand
        Dim Adapter As SqlDataAdapter = New SqlDataAdapter
        Dim Data As DataSet = New DataSet

        Conecta.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        Comando.Connection = Conecta
        Comando.CommandText = "sp_NORVALOR_FACTURAHDR_SelectINFORMECreditoTodas"
        Comando.CommandType = CommandType.StoredProcedure


        Comando.Parameters.Add("@FechaInicio", SqlDbType.DateTime).Value = FechaInicio
        Comando.Parameters.Add("@FechaFin ", SqlDbType.DateTime).Value = FechaFin

        Adapter.SelectCommand = Comando
        Adapter.Fill(Data)

        Comando.Connection.Close()
        Comando.Connection.Dispose()

        Return Data

    End Function

    ''' <summary>
    ''' Same as GetListadoFacturasCreditoTodas but runs the _New procedure.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Maestra apertura caja, Recibe como Parametro Id. de la apertura")>
    Public Function GetListadoFacturasCreditoTodasNew(FechaInicio As DateTime, FechaFin As DateTime) As DataSet

        Dim Conecta As SqlConnection = New SqlConnection
        Dim Comando As SqlCommand = New SqlCommand
        Dim Adapter As SqlDataAdapter = New SqlDataAdapter
        Dim Data As DataSet = New DataSet

        Conecta.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        Comando.Connection = Conecta
        Comando.CommandText = "sp_NORVALOR_FACTURAHDR_SelectINFORMECreditoTodas_New"
        Comando.CommandType = CommandType.StoredProcedure


        Comando.Parameters.Add("@FechaInicio", SqlDbType.DateTime).Value = FechaInicio
        Comando.Parameters.Add("@FechaFin", SqlDbType.DateTime).Value = FechaFin

        Adapter.SelectCommand = Comando
        Adapter.Fill(Data)

        Comando.Connection.Close()
        Comando.Connection.Dispose()

        Return Data

    End Function

    ''' <summary>
    ''' Uses the same date-range pattern to return invoices from the pending-invoice deletion
    ''' procedure.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Maestra apertura caja, Recibe como Parametro Id. de la apertura")>
    Public Function GetFacturasenEsperaAll(FechaInicio As DateTime, FechaFin As DateTime) As DataSet

        Dim Conecta As SqlConnection = New SqlConnection
        Dim Comando As SqlCommand = New SqlCommand
        Dim Adapter As SqlDataAdapter = New SqlDataAdapter
        Dim Data As DataSet = New DataSet

        Conecta.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        Comando.Connection = Conecta
        Comando.CommandText = "sp_NORVALOR_FACTURAHDR_SelectEliminacionFacturaEnEspera"
        Comando.CommandType = CommandType.StoredProcedure


        Comando.Parameters.Add("@FechaInicio", SqlDbType.DateTime).Value = FechaInicio
        Comando.Parameters.Add("@FechaFin ", SqlDbType.DateTime).Value = FechaFin

        Adapter.SelectCommand = Comando
        Adapter.Fill(Data)

        Comando.Connection.Close()
        Comando.Connection.Dispose()

        Return Data

    End Function

End Class
