' Stand-in for SAP Business One's DI API (SAPbobsCOM), used by WSPOS for tests and local runs:
' marketing documents (A/R invoices in OINV/INV1, A/R credit notes in ORIN/RIN1) and their lines.

''' A sales document. Add refuses a document without lines, for a customer not in OCRD, with an item
''' not in OITM or a tax code not in OSTC; it writes the header and lines under the next DocEntry,
''' with the totals SAP works out (line totals after discount, tax at the code's rate).
Public Class Documents
    Private ReadOnly Co As Company, Head As String, Rows As String

    Friend Sub New(co As Company, head As String, rows As String)
        Me.Co = co
        Me.Head = head
        Me.Rows = rows
    End Sub

    Public Property CardCode As String
    Public Property DocType As BoDocumentTypes
    Public Property HandWritten As BoYesNoEnum
    Public Property Comments As String
    Public Property TaxDate As Date
    Public Property DocCurrency As String
    Public Property NumAtCard As String
    Public Property DocDate As Date
    Public Property DocDueDate As Date
    Public Property BPL_IDAssignedToInvoice As Integer
    Public ReadOnly Property Lines As New Document_Lines

    Public Function Add() As Integer
        Try
            Dim items = Lines.All(Of Document_Lines)().Where(Function(l) Not String.IsNullOrEmpty(l.ItemCode)).ToList()
            If items.Count = 0 Then Return Co.Fail(-5002, "The document has no lines")
            Using cn = Co.Open()
                Dim cardName = Company.Exec(cn, "SELECT CardName FROM OCRD WHERE CardCode = @p0", CardCode)
                If cardName Is Nothing Then Return Co.Fail(-10, "Business partner '" & CardCode & "' not found in OCRD")
                Dim rates As New List(Of Double), total = 0.0, vat = 0.0
                For Each l In items
                    If Company.Exec(cn, "SELECT ItemCode FROM OITM WHERE ItemCode = @p0", l.ItemCode) Is Nothing Then
                        Return Co.Fail(-10, "Item '" & l.ItemCode & "' not found in OITM")
                    End If
                    Dim rate As Object = 0.0
                    If Not String.IsNullOrEmpty(l.TaxCode) Then rate = Company.Exec(cn, "SELECT Rate FROM OSTC WHERE Code = @p0", l.TaxCode)
                    If rate Is Nothing Then Return Co.Fail(-10, "Tax code '" & l.TaxCode & "' not found in OSTC")
                    rates.Add(CDbl(rate))
                    total += l.Total + l.Tax(CDbl(rate))
                    vat += l.Tax(CDbl(rate))
                Next
                ' Both DocEntry and DocNum get one more than the highest DocEntry in the header
                ' table, so they are always equal here; SAP Business One takes DocNum from the
                ' document's numbering series, so there the two numbers can differ.
                Dim key = CInt(Company.Exec(cn, "SELECT COALESCE(MAX(DocEntry), 0) + 1 FROM " & Head))
                ' Only the header and line tables are written here; in SAP Business One, adding an
                ' A/R invoice or credit note also posts its journal entry and moves the stock of
                ' inventory items.
                Company.Exec(cn, "INSERT INTO " & Head & " (DocEntry, DocNum, DocType, DocStatus, DocSubType, Handwrtten, CardCode, CardName, NumAtCard, " &
                             "DocDate, DocDueDate, TaxDate, DocCur, Comments, BPLId, VatSum, DocTotal, PaidToDate) " &
                             "VALUES (@p0, @p0, @p1, 'O', '--', @p2, @p3, @p4, @p5, @p6, @p7, @p8, @p9, @p10, @p11, @p12, @p13, 0)",
                             key, Company.Letter(DocType, "IS"), Company.Letter(HandWritten, "NY"), CardCode, cardName, NumAtCard,
                             DocDate, DocDueDate, TaxDate, DocCurrency, Comments, BPL_IDAssignedToInvoice, vat, total)
                For i = 0 To items.Count - 1
                    Dim l = items(i)
                    Company.Exec(cn, "INSERT INTO " & Rows & " (DocEntry, LineNum, LineStatus, ItemCode, Dscription, Quantity, PriceBefDi, DiscPrcnt, Price, " &
                                 "LineTotal, Currency, TaxCode, VatPrcnt, VatSum, WhsCode, TranType, UseBaseUn, WtLiable) " &
                                 "VALUES (@p0, @p1, 'O', @p2, @p3, @p4, @p5, @p6, @p7, @p8, @p9, @p10, @p11, @p12, @p13, @p14, @p15, @p16)",
                                 key, i, l.ItemCode, l.ItemDescription, l.Quantity, l.UnitPrice, l.DiscountPercent, l.UnitPrice * (1 - l.DiscountPercent / 100),
                                 l.Total, l.Currency, l.TaxCode, rates(i), l.Tax(rates(i)), l.WarehouseCode, CInt(l.TransactionType),
                                 Company.Letter(l.UseBaseUnits, "NY"), Company.Letter(l.WTLiable, "NY"))
                Next
            End Using
            Return Co.Fail(0, "")
        Catch ex As Exception
            Return Co.Fail(-1, ex.Message)
        End Try
    End Function
End Class

Public Class Document_Lines
    Inherits LinesBase

    Public Property Currency As String
    Public Property ItemCode As String
    Public Property ItemDescription As String
    Public Property Quantity As Double
    Public Property UnitPrice As Double
    Public Property DiscountPercent As Double
    Public Property TaxCode As String
    Public Property TransactionType As BoTransactionTypeEnum
    Public Property UseBaseUnits As BoYesNoEnum
    Public Property WTLiable As BoYesNoEnum
    Public Property WarehouseCode As String

    ''' The line total after discount, rounded to cents.
    Friend Function Total() As Double
        Return Math.Round(Quantity * UnitPrice * (1 - DiscountPercent / 100), 2)
    End Function

    Friend Function Tax(rate As Double) As Double
        Return Math.Round(Total() * rate / 100, 2)
    End Function
End Class
