Imports Fennoren.Bill.Transaction
Imports Fennoren.Web.Help
Imports ExampleHost

''' <summary>
''' Prints the sample bills of example\sample.sql the way the web application does, through the example
''' host's ASP.NET request context, and reads the receipt files. Tests that change a store's data put it back.
''' </summary>
Public Class AltaLinTests
    Private Shared ReadOnly WebFolder As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../example"))
    Private Shared ReadOnly PrintFolder As String = Path.Combine(Path.GetTempPath(), "altalin-tests")
    Private Shared ReadOnly DrawerCode As String = ChrW(27) & "p" & ChrW(0) & ChrW(25) & ChrW(250)
    Private Const BillDate As String = "2026-12-01"

    Private Shared Function Print(series As String, number As String, billDate As String, type As String, Optional storeCode As String = "1") As String
        Return Program.Print(WebFolder, {storeCode, series, number, billDate, type, PrintFolder})
    End Function

    Private Shared Function Receipt(name As String) As String()
        Return File.ReadAllLines(Path.Combine(PrintFolder, name & ".txt"))
    End Function

    ''' <summary>Prints a bill with one value of the sample data changed by sql (its parameter @p0), then puts it back.</summary>
    Private Shared Function PrintWith(sql As String, value As String, restoreValue As String, Optional series As String = "A", Optional number As String = "125", Optional billDate As String = BillDate) As String()
        Execute(sql, value)
        Try
            Assert.Equal("1", Print(series, number, billDate, "Bill"))
        Finally
            Execute(sql, restoreValue)
        End Try
        Return Receipt(series & number)
    End Function

    Private Shared Sub Execute(sql As String, value As String)
        Using con = Helper.GetConnection()
            con.Open()
            Dim cmd = con.CreateCommand()
            cmd.CommandText = sql
            Dim param = cmd.CreateParameter()
            param.ParameterName = "p0"
            param.Value = value
            cmd.Parameters.Add(param)
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    <Fact>
    Public Sub PrintsBill()
        Assert.Equal("1", Print("A", "125", BillDate, "Bill"))
        Dim lines = Receipt("A125")
        Assert.Equal(DrawerCode, lines(0))
        Assert.Equal("ALTALIN", lines(1))
        Assert.Contains("                Estimate", lines)
        Assert.Contains("Bill No: A125         Dt: 01/12/2026-10:42", lines)
        ' One line with PDiscountAmt > 0 adds the Disc column; Total Amount is MRP x Qty - ProductLevelDiscount.
        Assert.Contains(" Size    Disc", lines)
        Assert.Contains("            Total Amount :        430.50", lines)
        Assert.Contains("            Grand Total  :        420.50", lines)
        ' The terms come last, their long line wrapped at 40, then ESC "i" for option 88.
        Assert.Equal({"Goods once sold will not be taken back.", "Subject to Chennai jurisdiction only;", "all disputes are settled in the courts", "of Chennai.", "E.&O.E.", "", ChrW(27) & "i"}, lines.Skip(lines.Length - 7))
    End Sub

    <Fact>
    Public Sub PrintsDateAndAmountsUnderGermanCulture()
        ' German writes dates with "." and decimals with ",". The culture is the thread's, so the bill is printed
        ' here, outside a web request, where it stops at the terms after the date and the items.
        Dim serverCulture = Threading.Thread.CurrentThread.CurrentCulture
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
        Try
            Dim bill As New AltaLin With {.StoreCode = 1, .TransactionSeries = "A", .TransactionNumber = 125, .TransactionDate = New Date(2026, 12, 1), .Type = "Bill", .FilePath = PrintFolder}
            Assert.EndsWith("Error Check :FLast", bill.CreatePrint())
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = serverCulture
        End Try
        Dim lines = Receipt("A125")
        Assert.Contains("Bill No: A125         Dt: 01/12/2026-10:42", lines)
        Assert.Contains("Cotton Shirt        120.00    2      225", lines)
        Assert.Contains("            Total Amount :        430,50", lines)
    End Sub

    <Fact>
    Public Sub ClosesConnectionOfEachPrint()
        ' One application prints more bills than the 100 connections that the pool and the server allow.
        Dim host As BillHost = ApplicationHost.CreateApplicationHost(GetType(BillHost), "/", WebFolder)
        For i = 1 To 101
            Assert.Equal("1", host.Print({"1", "A", "125", BillDate, "Reprint", PrintFolder}))
        Next
    End Sub

    <Fact>
    Public Sub PrintsCopyWithoutCashDrawer()
        Assert.Equal("1", Print("A", "125", BillDate, "Reprint"))
        Dim lines = Receipt("A125")
        Assert.Equal("ALTALIN", lines(0))
        Assert.Contains("              EstimateCopy", lines)
        Assert.DoesNotContain(DrawerCode, lines)
    End Sub

    <Fact>
    Public Sub PrintsReturn()
        Assert.Equal("1", Print("R", "7", "2026-12-02", "Bill"))
        Dim lines = Receipt("R7")
        ' No title line between the two blank lines.
        Assert.Equal({"", "", "Ret No: R7        Ret Dt: 02/12/2026-16:05"}, lines.Skip(6).Take(3))
        Assert.DoesNotContain(" Size    Disc", lines)
        ' Negative lines go to Credit Amt, positive ones alone to Total Amount.
        Assert.Contains("            Total Amount :         40.00", lines)
        Assert.Contains("            Credit Amt   :       -120.00", lines)
    End Sub

    <Fact>
    Public Sub ReturnIsTitledCreditNoteForSylalia()
        Dim lines = PrintWith("UPDATE client SET client_name = @p0", "SYLALIA", "Fennoren Retail", "R", "7", "2026-12-02")
        Assert.Equal("               Credit Note", lines(7))
    End Sub

    <Fact>
    Public Sub ReportsFailedPrint()
        Assert.Equal(" - ssp_GetStoreDetails4PrintOutError Check :", Print("A", "125", BillDate, "Bill", "9"))
    End Sub

    <Fact>
    Public Sub StopsAtTermsOutsideWebRequest()
        Dim bill As New AltaLin With {.StoreCode = 1, .TransactionSeries = "A", .TransactionNumber = 125, .TransactionDate = New Date(2026, 12, 1), .Type = "Bill", .FilePath = PrintFolder}
        Assert.EndsWith("Error Check :FLast", bill.CreatePrint())
    End Sub

    <Fact>
    Public Sub PutsCashDrawerAfterTermsWhenOption154Is1()
        Dim lines = PrintWith("UPDATE store_options SET option_value = @p0 WHERE store_code = 1 AND option_id = 154", "1", "0")
        Assert.Equal("ALTALIN", lines(0))
        Assert.Equal(DrawerCode, lines.Last())
    End Sub

    <Fact>
    Public Sub PrintsStoreTermsBeforeSharedTerms()
        Dim storeTerms = Path.Combine(WebFolder, "shopaid/billpages/bills/Terms/1.txt")
        File.WriteAllText(storeTerms, "Store one terms" & vbCrLf)
        Try
            Assert.Equal("1", Print("A", "125", BillDate, "Bill"))
        Finally
            File.Delete(storeTerms)
        End Try
        Dim lines = Receipt("A125")
        Assert.Contains("Store one terms", lines)
        Assert.DoesNotContain("E.&O.E.", lines)
    End Sub

    <Fact>
    Public Sub AlignsSignature()
        Const AlignmentSql As String = "UPDATE store_print_texts SET text_value = @p0 WHERE store_code = 1 AND text_name = 'SignatureAlignment'"
        Assert.Contains("               For ALTALIN", PrintWith(AlignmentSql, "1", "1"))
        Assert.Contains("                             For ALTALIN", PrintWith(AlignmentSql, "2", "1"))
        Assert.Contains("For ALTALIN", PrintWith(AlignmentSql, "0", "1"))
    End Sub

    <Fact>
    Public Sub PrintsClientNameWhenStoreHasNoBrand()
        Assert.Equal("Fennoren Retail", PrintWith("UPDATE stores SET brand_name = @p0 WHERE store_code = 1", "", "ALTALIN")(1))
    End Sub
End Class
