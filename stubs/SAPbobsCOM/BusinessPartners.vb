' Stand-in for SAP Business One's DI API (SAPbobsCOM), used by WSPOS for tests and local runs:
' business partners, kept in OCRD.

''' A business partner: GetByKey reads one by CardCode, Update writes it back, Add creates a new one
''' (refused without a CardCode or when the CardCode is taken).
Public Class BusinessPartners
    Private ReadOnly Co As Company
    Private Key As String
    ''' <summary>
    ''' Only these ten OCRD columns are read and written in this stub, whereas the DI API's business
    ''' partner object also carries many more fields, such as its addresses and contact employees,
    ''' which its GetByKey, Add and Update handle too.
    ''' </summary>
    Private Const Columns = "CardCode, CardName, CardType, LicTradNum, Address, Currency, Phone1, Phone2, E_Mail, WTLiable"

    Friend Sub New(co As Company)
        Me.Co = co
    End Sub

    Public Property CardCode As String
    Public Property CardName As String
    Public Property CardType As BoCardTypes
    Public Property FederalTaxID As String
    Public Property Address As String
    Public Property Currency As String
    Public Property Phone1 As String
    Public Property Phone2 As String
    Public Property EmailAddress As String
    Public Property SubjectToWithholdingTax As BoYesNoEnum

    Public Function GetByKey(CardCode As String) As Boolean
        Dim t As DataTable
        Using cn = Co.Open()
            t = Company.Query(cn, "SELECT " & Columns & " FROM OCRD WHERE CardCode = @p0", CardCode)
        End Using
        If t.Rows.Count = 0 Then
            Co.Fail(-2028, "No matching records found: business partner '" & CardCode & "'")
            Return False
        End If
        Dim r = t.Rows(0)
        Dim s = Function(c As String) If(IsDBNull(r(c)), Nothing, CStr(r(c)))
        Key = s("CardCode")
        Me.CardCode = Key
        CardName = s("CardName")
        CardType = Math.Max(0, "CSL".IndexOf(If(s("CardType"), "C")))
        FederalTaxID = s("LicTradNum")
        Address = s("Address")
        Currency = s("Currency")
        Phone1 = s("Phone1")
        Phone2 = s("Phone2")
        EmailAddress = s("E_Mail")
        SubjectToWithholdingTax = If(s("WTLiable") = "Y", BoYesNoEnum.tYES, BoYesNoEnum.tNO)
        Return True
    End Function

    Public Function Update() As Integer
        If Key Is Nothing Then Return Co.Fail(-2028, "No business partner was read to update")
        Return Save("UPDATE OCRD SET CardName = @p1, CardType = @p2, LicTradNum = @p3, Address = @p4, Currency = @p5, " &
                    "Phone1 = @p6, Phone2 = @p7, E_Mail = @p8, WTLiable = @p9 WHERE CardCode = @p0", Key, False)
    End Function

    Public Function Add() As Integer
        If String.IsNullOrEmpty(CardCode) Then Return Co.Fail(-10, "The business partner has no CardCode")
        Return Save("INSERT INTO OCRD (" & Columns & ") VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8, @p9)", CardCode, True)
    End Function

    Private Function Save(sql As String, code As String, adding As Boolean) As Integer
        Try
            Using cn = Co.Open()
                Dim found = Company.Exec(cn, "SELECT CardCode FROM OCRD WHERE CardCode = @p0", code) IsNot Nothing
                If adding AndAlso found Then Return Co.Fail(-10, "Business partner '" & code & "' already exists")
                If Not adding AndAlso Not found Then Return Co.Fail(-2028, "No matching records found: business partner '" & code & "'")
                Company.Exec(cn, sql, code, CardName, Company.Letter(CardType, "CSL"), FederalTaxID, Address, Currency, Phone1, Phone2, EmailAddress,
                             Company.Letter(SubjectToWithholdingTax, "NY"))
            End Using
            Key = code
            Return Co.Fail(0, "")
        Catch ex As Exception
            Return Co.Fail(-1, ex.Message)
        End Try
    End Function
End Class
