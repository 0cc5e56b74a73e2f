' Stand-in for the web application's library Fennoren.Shopaid.Interfaces: the interface that the host
' loads bill-print plug-ins through, with the members that AltaLin implements.
Namespace Fennoren.Shopaid.Interfaces
    Public Interface IBillPrint
        Function CreatePrint() As Object
        Property StoreCode As Integer
        Property TerminalNumber As Integer
        Property TransactionDate As Date
        Property TransactionNumber As Integer
        Property TransactionSeries As String
        Property Type As String
        Property FilePath As String
        Property Mode As String
    End Interface
End Namespace
