' Stand-in for SAP Business One's DI API (SAPbobsCOM), used by WSPOS for tests and local runs:
' the enumerations WSPOS names, with only the members it uses, at the values SAP documents.

Public Enum BoObjectTypes
    oBusinessPartners = 2
    oInvoices = 13
    oCreditNotes = 14
    oIncomingPayments = 24
    oJournalEntries = 30
    BoRecordset = 300
End Enum

Public Enum BoYesNoEnum
    tNO = 0
    tYES = 1
End Enum

Public Enum BoDocumentTypes
    dDocument_Items = 0
End Enum

Public Enum BoCardTypes
    cCustomer = 0
End Enum

Public Enum BoTransactionTypeEnum
    botrntComplete = 0
End Enum

Public Enum BoRcptTypes
    rCustomer = 0
End Enum

Public Enum BoRcptCredTypes
    cr_Regular = 1
End Enum

Public Enum BoRcptInvTypes
    it_Invoice = 13
End Enum
