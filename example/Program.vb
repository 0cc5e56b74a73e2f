Imports Fennoren.Bill.Transaction
Imports Fennoren.Shopaid.Interfaces

''' <summary>
''' The example host does the web application's part and no more: it makes an ASP.NET application domain
''' over its web folder (the folder above bin), opens a request context there, prints one bill with AltaLin
''' and writes what CreatePrint returns.
''' Usage: ExampleHost.exe StoreCode TransactionSeries TransactionNumber TransactionDate(yyyy-MM-dd) Type FilePath
''' </summary>
Public Module Program
    Public Sub Main(args As String())
        Console.WriteLine(Print(Directory.GetParent(AppDomain.CurrentDomain.BaseDirectory.TrimEnd(Path.DirectorySeparatorChar)).FullName, args))
    End Sub

    Public Function Print(webFolder As String, args As String()) As String
        Dim host As BillHost = ApplicationHost.CreateApplicationHost(GetType(BillHost), "/", webFolder)
        Return host.Print(args)
    End Function
End Module

''' <summary>Runs inside the ASP.NET application domain.</summary>
Public Class BillHost
    Inherits MarshalByRefObject

    Public Function Print(args As String()) As String
        HttpContext.Current = New HttpContext(New SimpleWorkerRequest("", "", New StringWriter()))
        Dim bill As IBillPrint = New AltaLin()
        bill.StoreCode = args(0)
        bill.TransactionSeries = args(1)
        bill.TransactionNumber = args(2)
        bill.TransactionDate = Date.ParseExact(args(3), "yyyy-MM-dd", CultureInfo.InvariantCulture)
        bill.Type = args(4)
        bill.FilePath = args(5)
        Return bill.CreatePrint()
    End Function
End Class
