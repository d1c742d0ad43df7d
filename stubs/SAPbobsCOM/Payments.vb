' Stand-in for SAP Business One's DI API (SAPbobsCOM), used by WSPOS for tests and local runs:
' incoming payments, kept in ORCT with their checks (RCT1), invoices paid (RCT2) and credit vouchers (RCT3).

''' An incoming payment. Add refuses a payment with no amount, for a customer not in OCRD, applying
''' more than it pays, or to an invoice of OINV that is not the customer's open invoice. It writes the
''' payment under the next DocEntry and adds what it applies to each invoice's PaidToDate, closing
''' the invoice once that reaches its DocTotal.
Public Class Payments
    Private ReadOnly Co As Company

    Friend Sub New(co As Company)
        Me.Co = co
    End Sub

    Public Property ApplyVAT As BoYesNoEnum
    Public Property CardCode As String
    Public Property DocCurrency As String
    Public Property DocDate As Date
    Public Property TaxDate As Date
    Public Property DocType As BoRcptTypes
    Public Property Remarks As String
    Public Property Reference1 As String
    Public Property BPLID As Integer
    Public Property CashAccount As String
    Public Property CashSum As Double
    Public Property TransferAccount As String
    Public Property TransferSum As Double
    Public Property TransferRealAmount As Double
    Public Property TransferDate As Date
    Public Property TransferReference As String
    Public ReadOnly Property Checks As New Payments_Checks
    Public ReadOnly Property CreditCards As New Payments_CreditCards
    Public ReadOnly Property Invoices As New Payments_Invoices

    Public Function Add() As Integer
        Try
            Dim cheques = Checks.All(Of Payments_Checks)().Where(Function(c) c.CheckSum <> 0).ToList()
            Dim cards = CreditCards.All(Of Payments_CreditCards)().Where(Function(c) c.CreditSum <> 0).ToList()
            Dim paid = Invoices.All(Of Payments_Invoices)().Where(Function(i) i.DocEntry <> 0 OrElse i.SumApplied <> 0).ToList()
            Dim total = CashSum + TransferSum + cheques.Sum(Function(c) c.CheckSum) + cards.Sum(Function(c) c.CreditSum)
            Dim applied = paid.Sum(Function(i) i.SumApplied)
            If total <= 0 Then Return Co.Fail(-10, "The payment has no amount")
            If applied > total + 0.005 Then Return Co.Fail(-10, "The amount applied to invoices (" & applied & ") exceeds the payment (" & total & ")")
            Using cn = Co.Open()
                Dim cardName = Company.Exec(cn, "SELECT CardName FROM OCRD WHERE CardCode = @p0", CardCode)
                If cardName Is Nothing Then Return Co.Fail(-10, "Business partner '" & CardCode & "' not found in OCRD")
                For Each i In paid
                    ' Every applied line is looked up in OINV alone, whatever its InvoiceType, so
                    ' a credit note or journal entry line is refused here, whereas SAP Business
                    ' One accepts those document types in an incoming payment.
                    If Company.Exec(cn, "SELECT DocEntry FROM OINV WHERE DocEntry = @p0 AND CardCode = @p1 AND DocStatus = 'O'", i.DocEntry, CardCode) Is Nothing Then
                        Return Co.Fail(-10, "Invoice " & i.DocEntry & " is not an open invoice of '" & CardCode & "'")
                    End If
                Next
                ' No journal entry is written for the payment, unlike SAP Business One, which
                ' posts one to the accounts for each incoming payment it adds.
                Dim key = CInt(Company.Exec(cn, "SELECT COALESCE(MAX(DocEntry), 0) + 1 FROM ORCT"))
                Company.Exec(cn, "INSERT INTO ORCT (DocEntry, DocNum, DocType, CardCode, CardName, DocCurr, DocDate, TaxDate, Comments, Ref1, BPLId, ApplyVAT, " &
                             "CashAcct, CashSum, TrsfrAcct, TrsfrSum, TfrRealAmt, TrsfrDate, TrsfrRef, DocTotal) " &
                             "VALUES (@p0, @p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8, @p9, @p10, @p11, @p12, @p13, @p14, @p15, @p16, @p17, @p18)",
                             key, Company.Letter(DocType, "CAS"), CardCode, cardName, DocCurrency, DocDate, TaxDate, Remarks, Reference1, BPLID,
                             Company.Letter(ApplyVAT, "NY"), CashAccount, CashSum, TransferAccount, TransferSum, TransferRealAmount, TransferDate,
                             TransferReference, total)
                For n = 0 To cheques.Count - 1
                    Dim c = cheques(n)
                    Company.Exec(cn, "INSERT INTO RCT1 (DocNum, LineID, CheckAct, CheckSum, BankCode, CountryCod, DueDate, CheckNum) " &
                                 "VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7)",
                                 key, n, c.CheckAccount, c.CheckSum, c.BankCode, c.CountryCode, c.DueDate, c.CheckNumber)
                Next
                For n = 0 To paid.Count - 1
                    Dim i = paid(n)
                    Company.Exec(cn, "INSERT INTO RCT2 (DocNum, InvoiceId, DocEntry, DocLine, InvType, SumApplied) VALUES (@p0, @p1, @p2, @p3, @p4, @p5)",
                                 key, n, i.DocEntry, i.DocLine, CStr(CInt(i.InvoiceType)), i.SumApplied)
                    Company.Exec(cn, "UPDATE OINV SET PaidToDate = PaidToDate + @p1, " &
                                 "DocStatus = CASE WHEN PaidToDate + @p1 >= DocTotal - 0.005 THEN 'C' ELSE 'O' END WHERE DocEntry = @p0", i.DocEntry, i.SumApplied)
                Next
                For n = 0 To cards.Count - 1
                    Dim c = cards(n)
                    Company.Exec(cn, "INSERT INTO RCT3 (DocNum, LineID, CreditCard, CreditAcct, CrCardNum, CardValid, VoucherNum, OwnerIdNum, CrTypeCode, " &
                                 "FirstDue, FirstSum, CreditSum, CreditType) VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8, @p9, @p10, @p11, @p12)",
                                 key, n, c.CreditCard, c.CreditAcct, c.CreditCardNumber, c.CardValidUntil, c.VoucherNum, c.OwnerIdNum, c.PaymentMethodCode,
                                 c.FirstPaymentDue, c.FirstPaymentSum, c.CreditSum, Company.Letter(c.CreditType, " SUI"))
                Next
            End Using
            Return Co.Fail(0, "")
        Catch ex As Exception
            Return Co.Fail(-1, ex.Message)
        End Try
    End Function
End Class

Public Class Payments_Checks
    Inherits LinesBase

    Public Property CheckAccount As String
    Public Property CheckSum As Double
    Public Property BankCode As String
    Public Property CountryCode As String
    Public Property DueDate As Date
    Public Property CheckNumber As Integer
End Class

Public Class Payments_CreditCards
    Inherits LinesBase

    Public Property CardValidUntil As Date
    Public Property CreditAcct As String
    Public Property CreditSum As Double
    Public Property CreditCardNumber As String
    Public Property CreditCard As Integer
    Public Property CreditType As BoRcptCredTypes
    Public Property FirstPaymentDue As Date
    Public Property FirstPaymentSum As Double
    Public Property VoucherNum As String
    Public Property OwnerIdNum As String
    Public Property PaymentMethodCode As Integer
End Class

Public Class Payments_Invoices
    Inherits LinesBase

    Public Property DocEntry As Integer
    Public Property DocLine As Integer
    Public Property InvoiceType As BoRcptInvTypes
    Public Property SumApplied As Double
End Class
