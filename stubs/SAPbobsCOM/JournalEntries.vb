' Stand-in for SAP Business One's DI API (SAPbobsCOM), used by WSPOS for tests and local runs:
' journal entries, kept in OJDT with their lines in JDT1.

''' A journal entry. Add refuses one without lines, with a line without account, with no amount or
''' whose debits and credits don't balance; it writes it under the next TransId.
Public Class JournalEntries
    Private ReadOnly Co As Company

    Friend Sub New(co As Company)
        Me.Co = co
    End Sub

    Public Property TaxDate As Date
    Public Property DueDate As Date
    Public Property ReferenceDate As Date
    Public Property Memo As String
    Public Property Reference As String
    Public Property Reference2 As String
    Public ReadOnly Property Lines As New JournalEntries_Lines

    Public Function Add() As Integer
        Try
            Dim rows = Lines.All(Of JournalEntries_Lines)().Where(Function(l) l.Debit <> 0 OrElse l.Credit <> 0 OrElse Not String.IsNullOrEmpty(l.AccountCode)).ToList()
            If rows.Count = 0 Then Return Co.Fail(-10, "The journal entry has no lines")
            ' Only the presence of an account or short name is checked; the code is not looked up
            ' in any account table, whereas SAP Business One rejects a line whose account does not
            ' exist.
            If rows.Any(Function(l) String.IsNullOrEmpty(l.AccountCode) AndAlso String.IsNullOrEmpty(l.ShortName)) Then Return Co.Fail(-10, "A journal entry line has no account")
            Dim debit = Math.Round(rows.Sum(Function(l) l.Debit), 2), credit = Math.Round(rows.Sum(Function(l) l.Credit), 2)
            If debit = 0 AndAlso credit = 0 Then Return Co.Fail(-10, "The journal entry has no amount")
            If debit <> credit Then Return Co.Fail(-10, "Unbalanced transaction: debits " & debit & ", credits " & credit)
            Using cn = Co.Open()
                Dim key = CInt(Company.Exec(cn, "SELECT COALESCE(MAX(TransId), 0) + 1 FROM OJDT"))
                Company.Exec(cn, "INSERT INTO OJDT (TransId, Number, RefDate, DueDate, TaxDate, Memo, Ref1, Ref2, LocTotal) " &
                             "VALUES (@p0, @p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7)", key, ReferenceDate, DueDate, TaxDate, Memo, Reference, Reference2, debit)
                For n = 0 To rows.Count - 1
                    Dim l = rows(n)
                    Company.Exec(cn, "INSERT INTO JDT1 (TransId, Line_ID, Account, ShortName, ContraAct, Debit, Credit, DueDate, RefDate, TaxDate) " &
                                 "VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8, @p9)",
                                 key, n, If(l.AccountCode, l.ShortName), If(l.ShortName, l.AccountCode), l.ContraAccount, l.Debit, l.Credit,
                                 l.DueDate, l.ReferenceDate1, l.TaxDate)
                Next
            End Using
            Return Co.Fail(0, "")
        Catch ex As Exception
            Return Co.Fail(-1, ex.Message)
        End Try
    End Function
End Class

Public Class JournalEntries_Lines
    Inherits LinesBase

    Public Property AccountCode As String
    Public Property ContraAccount As String
    Public Property Credit As Double
    Public Property Debit As Double
    Public Property DueDate As Date
    Public Property ReferenceDate1 As Date
    Public Property ShortName As String
    Public Property TaxDate As Date

    Public Sub SetCurrentLine(LineNum As Integer)
        MoveTo(LineNum)
    End Sub
End Class
