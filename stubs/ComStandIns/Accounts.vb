' Stand-in for the accounts program's component Accounts{Retail|FNB|DIST}SOLBENIA.clsSOLBENIAAccounts (compile type SOLBENIA, as
' clsInit gives it), a host program that is not in the repository: an installation whose databases have no extra columns,
' so ColumnCompare answers "".
Imports System.Runtime.InteropServices

<ProgId("AccountsRetailSOLBENIA.clsSOLBENIAAccounts")>
Public Class clsSOLBENIAAccounts
    ''' <summary>Connects to the product's (or main) database; a DE installation also passes a flag and its Trac database set.</summary>
    Public Sub TracDBConnection(name As String, Optional flag As Boolean = False, Optional dbSet As String = "")
    End Sub

    ''' <summary>The columns the databases have beyond the product's own, as XML dtl nodes (database, table, column); "" for none.</summary>
    Public Function ColumnCompare(productPath As String, Optional audit As String = "", Optional company As String = "", Optional trac As String = "", Optional tracMaster As String = "") As String
        Return ""
    End Function
End Class

<ProgId("AccountsFNBSOLBENIA.clsSOLBENIAAccounts")>
Public Class clsSOLBENIAAccountsFNB
    Inherits clsSOLBENIAAccounts
End Class

<ProgId("AccountsDISTSOLBENIA.clsSOLBENIAAccounts")>
Public Class clsSOLBENIAAccountsDIST
    Inherits clsSOLBENIAAccounts
End Class
