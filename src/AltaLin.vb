' Builds a plain-text bill, 40 columns wide, for one transaction and writes it to a file under the
' configured folder, named from the transaction series and number. The caller sets the IBillPrint
' properties (store, date, series, number, folder, type) and then calls CreatePrint. CreatePrint
' opens a connection and loads the bill header and product lines as XML through BillPrintHelper.
' It also loads store details through a stored procedure. It then writes, in order, the store
' header, title, bill and customer lines, product table, totals, signature and footer messages,
' terms text and optional printer control sequences. Errors are not thrown: the method returns "1"
' on success, or the exception message tagged with the section being written.
Imports System
Imports System.Linq
Imports System.Text
Imports Fennoren.Shopaid.Data4Sql
Imports Fennoren.Shopaid.Interfaces
Imports System.IO
Imports System.Xml
Imports System.Data.Common
Imports Fennoren.Web.Help
Imports Fennoren.Web.Help2
Imports Fennoren.Web.Util4BillPrint

''' <summary>
''' Holds the print parameters as fields that the IBillPrint properties wrap. CreatePrint reads them
''' when it is called, so they must be set before that call.
''' </summary>
Public Class AltaLin
Implements IBillPrint
    Private Print_StoreCode As Integer
    Private Print_TerminalNumber As Integer
    Private Print_TransactionDate As Date
    Private Print_TransactionNumber As Integer
    Private Print_TransactionSeries As String
    Private Print_Type As String
    Private Print_FilePath As String
    Private Print_Mode As String
    Private PrintResult As String = "1"
    ''' <summary>
    ''' CreatePrint declares its own local Con, which hides this field, so the connection it opens
    ''' and closes is the local one.
    ''' </summary>
    Private Con As DbConnection
    Private Cmd As DbCommand
    Dim ParentFolderName As String
  Dim ParamTable As Hashtable
  ''' <summary>
  ''' Returns a status string rather than raising errors. printTxt is set to a stage label before
  ''' each section, so a failure returns something like "&lt;message&gt;Error Check :City". That
  ''' tells which part of the bill was being built.
  ''' </summary>
  Public Function CreatePrint() As Object Implements IBillPrint.CreatePrint
    Dim outStream As StreamWriter = Nothing
    Dim fs As FileStream = Nothing
    Dim Titles, sizeStr As String
    Dim SIVNo As Integer, BilePrintCount As Integer
    Dim sAmt As Double
    Dim textLineBuilder As StringBuilder
    Dim alignStr As String
    Dim TransXMLNode As XmlNode
    Dim s3 As String = "", billNo As String
    Dim Con As DbConnection = Nothing, CreditAmt As Double = 0.0
    Dim S1, S2 As String
    Dim PrnDtXML As XmlDocument, PrnDtlXML As XmlDocument
    Dim DisAmount As Double = 0.0
    Dim ExpDate As String = ""
    Dim CashDrawerYes As Integer = 0
    Dim printTxt As String = ""
    Dim ExpStr As String()
    Dim printFileName As String
    Dim ItemBuild As StringBuilder
    Dim disAmt As Double = 0.0
    Dim ProdDetNodes As XmlNodeList
    Dim errMsg As String = "1"
    Dim BrandName As String = ""
    Dim DiscountModeFlag As Boolean = False
    Dim Result As String
    Dim StoreNode As XmlNode
    Dim StoreXML As XmlDocument
    Dim TermsFilePath As String = ""
    Dim termsArr() As String
    Dim PrintType As String = ""
    Dim MrpCreditTot As Double = 0.0
    Dim ProdDisAmt As Integer = 0, PosQty As Integer = 0
    ' Every fixed layout below adds up to this width, for example the table heading:
    ' 18+1+7+1+4+1+8 = 40 characters.
    Dim LineLen As Integer = 40
    Dim Cashdrawer As String = ""
    Dim CashTxt As String
        Dim xmlDoc As New XmlDocument()

        Try
            ParentFolderName = Helper.GetParentFolderName

            If Not Directory.Exists(Print_FilePath) Then
                Directory.CreateDirectory(Print_FilePath)
            End If
            ' Writing through the Type property changes Print_Type itself. After one call, Type is
            ' no longer "Bill", so a second call on the same instance takes the else branch and
            ' prints "EstimateCopy".
            If Type = "Bill" Then
                Type = "Estimate"
            Else
                Type = "EstimateCopy"
            End If
            Dim PrintData As New Hashtable

            Con = Helper.GetConnection()
            Con.Open()
            PrintData.Add("bDate", Print_TransactionDate)
            PrintData.Add("bSeries", Print_TransactionSeries)
            PrintData.Add("bNumber", Print_TransactionNumber)
            PrintData.Add("SCode", Print_StoreCode)
            billNo = Print_TransactionSeries & Print_TransactionNumber
            ' Both helpers return XML strings for the same date, series, number and store key.
            ' They are loaded into separate documents: S1 holds the single BillHeader and S2 holds
            ' the Product rows.
            S1 = Fennoren.Web.Util4BillPrint.BillPrintHelper.GetBillCopyHeader4Print(Con, PrintData, 2)
            S2 = Fennoren.Web.Util4BillPrint.BillPrintHelper.GetBillCopyDetail4Print(Con, PrintData, 2)

            PrnDtXML = New XmlDocument()
            PrnDtXML.LoadXml(S1)
            PrnDtlXML = New XmlDocument()
            PrnDtlXML.LoadXml(S2)
            TransXMLNode = PrnDtXML.DocumentElement.SelectSingleNode("//BillInfo/BillHeader")
            ' The XPath numeric filter picks products whose PDiscountAmt is above zero. If any
            ' exist, an extra "Disc" column is printed in the heading and on every item line.
            ProdDetNodes = PrnDtlXML.DocumentElement.SelectNodes("//BillInfo/Product[@PDiscountAmt>0]")
            If ProdDetNodes.Count > 0 Then DiscountModeFlag = True

            ProdDetNodes = PrnDtlXML.DocumentElement.SelectNodes("//BillInfo/Product")
            ' billNo joins series and number with no separator, so series "A" and number 125 give
            ' "A125.txt".
            printFileName = Print_FilePath + "\" + billNo + ".txt"

            ' FileMode.Create overwrites an earlier file for the same bill. The file is opened
            ' before the store lookup, so a later failure still leaves a partly written or empty
            ' file behind.
            fs = New FileStream(printFileName, FileMode.Create, FileAccess.Write)
            outStream = New StreamWriter(fs)

            ' The result counts as usable only if it contains "<StoreDetails>". Any other text is
            ' rethrown with the procedure name appended and ends up in the returned error string.
            Result = Helper.GetResult4StoredProcedure("ssp_GetStoreDetails4PrintOut", Print_StoreCode)
            If Result.Contains("<StoreDetails>") Then
                StoreXML = New XmlDocument()
                StoreXML.LoadXml(Result)
                StoreNode = StoreXML.DocumentElement.SelectSingleNode("//StoreDetails/Store")
            Else
                Throw New ApplicationException(Result + " - ssp_GetStoreDetails4PrintOut")
            End If

            ' If the XPath finds no Store element, StoreNode is Nothing and the first attribute
            ' read fails under this label.
            printTxt = "ClientName"

            If StoreNode.Attributes("StoreBrandName").Value <> String.Empty Then
                BrandName = StoreNode.Attributes("StoreBrandName").Value
            Else
                BrandName = Setup.GetClientName(Con)
            End If
            printTxt = "EnableCashDrawer"
            ' The cash-drawer sequence is written only for non-copy prints, and only when option
            ' 91 is 1. Option 154 chooses the position: 0 writes it here, before the brand name,
            ' and 1 writes it at the very end of the file.
            If Type <> "EstimateCopy" AndAlso Type <> "InvoiceCopy" Then
                CashDrawerYes = Helper.GetOptionValue(2, 91, Print_StoreCode, Con, Nothing)
                If CashDrawerYes = 1 Then
                    If Helper.GetOptionValue(2, 154, Print_StoreCode, Con, Nothing) = 0 Then
                        Cashdrawer = Helper.GetOptionValue(2, 92, Print_StoreCode, Con, Nothing)
                        If Cashdrawer <> "" Then
                            CashTxt = BillPrintHelper.GetCashDrawerSeq(Cashdrawer)
                            outStream.WriteLine(CashTxt)
                        End If
                    End If
                End If

            End If
            outStream.WriteLine(BrandName)

            printTxt = "Address"
            textLineBuilder = New StringBuilder()
            If StoreNode.Attributes("Address1").Value <> "" Then
                textLineBuilder.Append(StoreNode.Attributes("Address1").Value)
            End If
            If StoreNode.Attributes("Address2").Value <> "" Then
                textLineBuilder.Append("," & StoreNode.Attributes("Address2").Value)
            End If
            If StoreNode.Attributes("Address3").Value <> "" Then
                textLineBuilder.Append("," & StoreNode.Attributes("Address3").Value)
            End If
            ' Centres by padding to half the line plus half the text. PadLeft takes an Integer, so
            ' the Double is rounded. For example, a 25-character address gives 20 + 12.5 = 32.5,
            ' which rounds to 32, so 7 spaces are added. These address lines are not cut to
            ' LineLen.
            outStream.WriteLine(textLineBuilder.ToString().PadLeft(LineLen / 2 + textLineBuilder.ToString().Length / 2))

            printTxt = "City"
            textLineBuilder = New StringBuilder()
            ' City is compared as a number, so the attribute must parse numerically. A non-zero
            ' value prints CityName, not the code.
            If StoreNode.Attributes("City").Value <> 0 Then
                textLineBuilder.Append(StoreNode.Attributes("CityName").Value)
            End If
            If StoreNode.Attributes("Pincode").Value <> "" Then
                textLineBuilder.Append(" " + StoreNode.Attributes("Pincode").Value)
            End If
            outStream.WriteLine(textLineBuilder.ToString().PadLeft(LineLen / 2 + textLineBuilder.ToString().Length / 2))

            printTxt = "LandLine"
            textLineBuilder = New StringBuilder()
            If StoreNode.Attributes("LandLine").Value <> "" Then textLineBuilder.Append("PH: " & StoreNode.Attributes("LandLine").Value)
            ' Strings.Left caps the centred line at 40 characters. Text longer than 40 gets no
            ' padding and is simply cut.
            outStream.WriteLine(Strings.Left(textLineBuilder.ToString().PadLeft(LineLen / 2 + textLineBuilder.ToString().Length / 2), LineLen))

            printTxt = "TINNumber"
            textLineBuilder = New StringBuilder()
            ' Only the part of TINNumber before the first comma is printed. The CST text is
            ' appended directly after it.
            If StoreNode.Attributes("TINNumber").Value <> "" Then
                textLineBuilder.Append("TIN No: " + StoreNode.Attributes("TINNumber").Value.Split(",")(0))
            End If
            If StoreNode.Attributes("CSTNumber").Value <> "" Then
                textLineBuilder.Append("CST No: " + StoreNode.Attributes("CSTNumber").Value)
            End If
            outStream.WriteLine(Strings.Left(textLineBuilder.ToString.PadLeft(LineLen / 2 + textLineBuilder.ToString.Length / 2), LineLen))

            printTxt = "TransId"
            outStream.WriteLine("")
            ' TransId 2 prints as a return. The "Credit Note" title appears only when the client
            ' name is "SYLALIA", otherwise there is no title line, and the "Ret No"/"Ret Dt"
            ' labels are used.
            If TransXMLNode.Attributes("TransId").Value = 2 Then
                If Setup.GetClientName(Con) = "SYLALIA" Then
                    outStream.WriteLine("Credit Note".PadLeft(LineLen / 2 + "Credit Note".Length / 2))
                End If
            Else
                outStream.WriteLine(Type.PadLeft(LineLen / 2 + Type.Length / 2))
            End If
            outStream.WriteLine("")
            printTxt = "Date"
            ' The "/" in the format string is quoted, so it stays "/" whatever the culture's date
            ' separator. The split below relies on it to rebuild yyyy-MM-dd for DateFormatYMD2DMY.
            Dim transdate As String = Print_TransactionDate.ToString("yyyy'/'MM'/'dd")
            Dim date_Right As String = transdate.Split("/")(0) + "-" + transdate.Split("/")(1) + "-" + transdate.Split("/")(2)
            textLineBuilder = New StringBuilder()
            If TransXMLNode.Attributes("TransId").Value = 2 Then
                ' For a return, the bill number is padded to 9 and the date block to 12. A sale
                ' uses 12 and 15, so both rows line up under the "Ret"/"Bill" labels.
                textLineBuilder.Append("Ret No: " + billNo.PadRight(9) + " " + ("Ret Dt: " + Helper.DateFormatYMD2DMY(date_Right) + "-" + TransXMLNode.Attributes("BillTime").Value).PadLeft(12))
            Else
                textLineBuilder.Append("Bill No: " + billNo.PadRight(12) + " " + ("Dt: " + Helper.DateFormatYMD2DMY(date_Right) + "-" + TransXMLNode.Attributes("BillTime").Value).PadLeft(15))
            End If

            printTxt = "Customer"
            outStream.WriteLine(textLineBuilder)
            textLineBuilder = New StringBuilder()
            ' The customer code is cut and padded to exactly 8 characters, so "SMan:" always
            ' starts in the same column.
            outStream.Write("Privilege Customer No: " + Strings.Left(TransXMLNode.Attributes("CustomerCode").Value, 8).PadRight(8))
            ' A salesman code of 0 prints as blank. Any other code is cut to 3 characters.
            outStream.WriteLine("SMan: " + Strings.Left(CStr(IIf(TransXMLNode.Attributes("SalesmanCode").Value <> 0, TransXMLNode.Attributes("SalesmanCode").Value, "")), 3))
            outStream.WriteLine(Strings.Left("Name : " + TransXMLNode.Attributes("CustomerName").Value, LineLen))
            If TransXMLNode.Attributes("Address1").Value <> "" Or TransXMLNode.Attributes("Address2").Value <> "" Then
                outStream.WriteLine(Strings.Left(TransXMLNode.Attributes("Address1").Value + " " + TransXMLNode.Attributes("Address2").Value, LineLen))
            End If

            If TransXMLNode.Attributes("Address3").Value <> "" Then
                outStream.WriteLine(Strings.Left(TransXMLNode.Attributes("Address3").Value, LineLen))
            End If

            printTxt = "AdditionalInfo"
            ' AdditionalInformation is optional in the header XML, so its presence is checked
            ' before the value is read.
            If TransXMLNode.Attributes.GetNamedItem("AdditionalInformation") IsNot Nothing Then
                If TransXMLNode.Attributes("AdditionalInformation").Value <> "" Then
                    outStream.WriteLine(Strings.Left("Addl. Info    : " + TransXMLNode.Attributes("AdditionalInformation").Value, LineLen))
                End If
            End If

            outStream.WriteLine()

            Dim TaxDic As Hashtable = New Hashtable()

            For z1 = 1 To LineLen
                outStream.Write("-")
            Next
            outStream.WriteLine()

            ' Start of Heading Displaying'
            printTxt = "TableFormat"

            ' Titles and sizeStr start as Nothing. VB concatenation treats Nothing as an empty
            ' string, so += builds the heading from scratch.
            Titles += "ProductName".PadRight(18) & " "
            Titles += "Rate".PadLeft(7) & " "
            Titles += "Qty".PadLeft(4) & " "
            Titles += "Amount".PadLeft(8)
            outStream.WriteLine(Titles)

            ' Start of Item Deatil Display'
            printTxt = "TableDetail"

            ' " Size" is the second heading row. It matches the Attribute1 text printed on the
            ' second line of each item.
            sizeStr += " Size".PadLeft(0)
            If DiscountModeFlag Then sizeStr += " Disc".PadLeft(8)
            outStream.WriteLine(sizeStr)

            For z = 1 To LineLen
                outStream.Write("-")
            Next
            outStream.WriteLine()
            printTxt = "BillPrintHelper"
            ' The store-level item header and footer texts are printed only when the helper
            ' returns non-empty text.
            s3 = BillPrintHelper.GetBillItemHeader(Print_StoreCode, Con)
            If s3 <> "" Then
                outStream.WriteLine(s3)
                outStream.WriteLine("")
            End If
            printTxt = "ProductDetail"

            ' Each product prints two lines: name, MRP, quantity and amount, then Attribute1 and
            ' an optional discount. The running totals for the footer are summed here too.
            For Each node1 As XmlNode In ProdDetNodes
                SIVNo = SIVNo + 1
                disAmt = Val(node1.Attributes("PDiscountAmt").Value)
                ' Only positive quantities count towards Total Amount, Total Pieces and the
                ' printed discount. Negative quantities go to CreditAmt instead, and a zero
                ' quantity adds to neither. ProdDisAmt and PosQty are Integers, so each added Val
                ' result is rounded.
                If Val(node1.Attributes("Quantity").Value) > 0 Then
                    sAmt += XmlConvert.ToDouble(node1.Attributes("Amount").Value) + disAmt
                    PosQty = PosQty + Val(node1.Attributes("Quantity").Value)
                    ProdDisAmt = ProdDisAmt + Val(node1.Attributes("Discount").Value)
                    ' MrpCreditTot adds MRP times quantity less ProductLevelDiscount. MRP 120,
                    ' quantity 2 and discount 15 add 225.
                    MrpCreditTot += (XmlConvert.ToDouble(node1.Attributes("MRP").Value) * XmlConvert.ToDouble(node1.Attributes("Quantity").Value)) - XmlConvert.ToDouble(node1.Attributes("ProductLevelDiscount").Value)
                End If
                If Val(node1.Attributes("Quantity").Value) < 0 Then CreditAmt = CreditAmt + Val(node1.Attributes("Amount").Value) + disAmt

                If node1.Attributes("ExpiryDate").Value <> "" Then
                    ExpStr = node1.Attributes("ExpiryDate").Value.Split("/")
                    ExpDate = ExpStr(1) + "/" + Strings.Right(ExpStr(2), 2)
                End If

                ItemBuild = New StringBuilder
                ItemBuild.Append(Strings.Left(node1.Attributes("ProductName").Value.PadRight(18), 18) & " ")
                ItemBuild.Append(node1.Attributes("MRP").Value.PadLeft(7) & " ")
                ItemBuild.Append(node1.Attributes("Quantity").Value.PadLeft(4) & " ")
                ' The attribute strings are read as XML numbers, whatever the culture's decimal
                ' separator. A non-numeric MRP, Quantity or ProductLevelDiscount throws and is
                ' reported under "ProductDetail".
                ItemBuild.Append(CStr(XmlConvert.ToDouble(node1.Attributes("MRP").Value) * XmlConvert.ToDouble(node1.Attributes("Quantity").Value) - XmlConvert.ToDouble(node1.Attributes("ProductLevelDiscount").Value)).PadLeft(8))
                outStream.WriteLine(ItemBuild.ToString)

                ItemBuild = New StringBuilder
                ' " " plus Attribute1 is cut to 4 characters, so at most the first 3 characters of
                ' Attribute1 are shown.
                ItemBuild.Append(Strings.Left(" " + node1.Attributes("Attribute1").Value, 4))
                If DiscountModeFlag Then ItemBuild.Append(CStr(Val(node1.Attributes("ProductLevelDiscount").Value)).PadLeft(12))
                ' DisAmount sums Discount over every line, whatever the quantity sign. It only
                ' decides whether the Discount total line appears.
                DisAmount = DisAmount + Val(node1.Attributes("Discount").Value)
                outStream.WriteLine(ItemBuild.ToString())

                ' Only the first Tax value seen for each TaxSymbol is kept. Later lines with the
                ' same symbol are skipped.
                If node1.Attributes("TaxSymbol").Value <> "" Then
                    If TaxDic.ContainsKey(node1.Attributes("TaxSymbol").Value) = False Then
                        TaxDic.Add(node1.Attributes("TaxSymbol").Value, node1.Attributes("Tax").Value)
                    End If
                End If
            Next
            printTxt = "Footer"
            outStream.WriteLine()
            s3 = BillPrintHelper.GetBillItemFooter(Print_StoreCode, Con)
            If s3 <> "" Then outStream.WriteLine(s3)

            For z1 = 1 To LineLen
                outStream.Write("-")
            Next
            ' Each total row is a 27-character label plus a 13-character value, 40 in all. "FIXED"
            ' formatting prints at least one integer digit and two decimals.
            outStream.WriteLine()

            ' Totals
            outStream.WriteLine(("Total Amount : ").PadLeft(27) & Strings.Format(MrpCreditTot, "FIXED").PadLeft(13))
            If Not CreditAmt = 0 Then
                outStream.WriteLine(("Credit Amt   : ").PadLeft(27) & Strings.Format(CreditAmt, "FIXED").PadLeft(13))
            End If
            ' The row appears when DisAmount is non-zero, but the figure printed is ProdDisAmt,
            ' which counts positive-quantity lines only.
            If Not DisAmount = 0 Then
                outStream.WriteLine(("Discount     : ").PadLeft(27) & Strings.Format(ProdDisAmt, "FIXED").PadLeft(13))
            End If
            ' 26 spaces plus 14 dashes underline only the value column of the total rows.
            outStream.Write("".PadLeft(26))
            For z = 1 To 14
                outStream.Write("-")
            Next
            outStream.WriteLine()
            ' Grand Total comes from the header's BillAmount, not from the sums worked out in the
            ' loop.
            outStream.WriteLine(("Grand Total  : ").PadLeft(27) & Strings.Format(Val(TransXMLNode.Attributes("BillAmount").Value), "FIXED").PadLeft(13))
            outStream.Write("".PadLeft(26))
            For z = 1 To 14
                outStream.Write("-")
            Next
            outStream.WriteLine()

            outStream.WriteLine(("Total Pieces : " + CStr(PosQty)).PadRight(LineLen))
            outStream.WriteLine(("VAT inclusive: " + TransXMLNode.Attributes("TotalVAT").Value).PadRight(LineLen))
            outStream.WriteLine(("Amount tender: " + TransXMLNode.Attributes("AmountTendered").Value).PadRight(LineLen))
            Dim balPaid As Object = TransXMLNode.Attributes("BalancePaid").Value
            ' BalancePaid is compared numerically with 0, so the row is skipped when the value is
            ' zero.
            If balPaid <> 0 Then outStream.WriteLine(("Balance Given:  " + balPaid.ToString).PadRight(LineLen))

            printTxt = "FooterLast"
            outStream.WriteLine()
            s3 = BillPrintHelper.GetSignatureText(Print_StoreCode, Con)
            If s3 <> "" Then
                alignStr = BillPrintHelper.GetSignatureAlignment(Print_StoreCode, Con)
                ' Signature alignment "1" centres the text and "2" right-aligns it to 40 columns.
                ' Any other value prints it left-aligned.
                If alignStr = "1" Then
                    outStream.WriteLine(s3.Trim().PadLeft(LineLen / 2 + s3.Length / 2))
                ElseIf alignStr = "2" Then
                    outStream.WriteLine(s3.Trim().PadLeft(LineLen))
                Else
                    outStream.WriteLine(s3.Trim())
                End If
            End If

            s3 = BillPrintHelper.GetBillFooterMessage1(Print_StoreCode, Con)
            If s3 <> "" Then outStream.WriteLine(s3.Trim().PadRight(LineLen))
            s3 = BillPrintHelper.GetBillFooterMessage2(Print_StoreCode, Con)
            If s3 <> "" Then outStream.WriteLine(s3.Trim().PadRight(LineLen))
            s3 = BillPrintHelper.GetBillFooterMessage3(Print_StoreCode, Con)
            If s3 <> "" Then outStream.WriteLine(s3.Trim().PadRight(LineLen))

            For j2 = 1 To 2
                outStream.WriteLine("")
            Next
            printTxt = "FLast"
            If PrintType = "TestPrint" Then

                If File.Exists(System.Web.HttpContext.Current.Server.MapPath("/shopaid/billpages/bills/Terms/" & BilePrintCount & ".txt")) Then
                    TermsFilePath = System.Web.HttpContext.Current.Server.MapPath("/shopaid/billpages/bills/Terms/" & BilePrintCount & ".txt")
                ElseIf File.Exists(System.Web.HttpContext.Current.Server.MapPath("/shopaid/billpages/bills/Terms/Terms.txt")) Then
                    TermsFilePath = System.Web.HttpContext.Current.Server.MapPath("/shopaid/billpages/bills/Terms/Terms.txt")
                End If
            Else
                ' A store-specific Terms file named after the store code wins over the shared
                ' Terms.txt. If neither exists, TermsFilePath stays empty and no terms are
                ' printed. MapPath needs an active HttpContext.
                If File.Exists(System.Web.HttpContext.Current.Server.MapPath("/shopaid/billpages/bills/Terms/" & Print_StoreCode & ".txt")) Then
                    TermsFilePath = System.Web.HttpContext.Current.Server.MapPath("/shopaid/billpages/bills/Terms/" & Print_StoreCode & ".txt")
                ElseIf File.Exists(System.Web.HttpContext.Current.Server.MapPath("/shopaid/billpages/bills/Terms/Terms.txt")) Then
                    TermsFilePath = System.Web.HttpContext.Current.Server.MapPath("/shopaid/billpages/bills/Terms/Terms.txt")
                End If
            End If
            printTxt = "Flast2"
            If TermsFilePath <> "" Then
                Using reader As New StreamReader(TermsFilePath)
                    ' LF is turned into a space before splitting on CR. A CRLF file therefore
                    ' yields lines after the first that start with a space, which the IIf below
                    ' removes. For example, "A" CRLF "B" gives "A" and " B", printed as "A" and
                    ' "B".
                    termsArr = reader.ReadToEnd().Replace(vbLf, " ").ToString().Split(Chr(13))
                End Using
                For Each LineStr As String In termsArr
                    ' Lines longer than 40 characters are passed to Helper2.splitPaymentStr with
                    ' the width. Empty pieces are skipped.
                    If LineStr.Length > LineLen Then
                        outStream.WriteLine(Helper2.splitPaymentStr(LineStr, LineLen))
                    ElseIf LineStr.Length > 0 Then
                        outStream.WriteLine(IIf(LineStr.Substring(0, 1) = " ", LineStr.Substring(1, LineStr.Length - 1), LineStr))
                    End If
                Next
            End If
            printTxt = "Flast3"
            ' When option 88 is 1, an ESC "i" control sequence is appended after the terms.
            If Helper.GetOptionValue(2, 88, Print_StoreCode, Con, Nothing) = 1 Then
                outStream.WriteLine(Chr(27) & "i")
            End If
            printTxt = "Flast5"
            ' This is the second cash-drawer position, used when option 154 is 1. The option
            ' checks match the earlier block, so the sequence is written at most once per bill.
            If Type <> "EstimateCopy" AndAlso Type <> "InvoiceCopy" Then
                CashDrawerYes = Helper.GetOptionValue(2, 91, Print_StoreCode, Con, Nothing)
                If CashDrawerYes = 1 Then
                    If Helper.GetOptionValue(2, 154, Print_StoreCode, Con, Nothing) = 1 Then
                        Cashdrawer = Helper.GetOptionValue(2, 92, Print_StoreCode, Con, Nothing)
                        If Cashdrawer <> "" Then
                            CashTxt = BillPrintHelper.GetCashDrawerSeq(Cashdrawer)
                            outStream.WriteLine(CashTxt)
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            errMsg = ex.Message + "Error Check :" + printTxt
        Finally
            ' Closing the writer flushes buffered text to the file. The stream and the local
            ' connection are closed here even when an exception was caught.
            If outStream IsNot Nothing Then outStream.Close()
            If fs IsNot Nothing Then fs.Close()
            If Con IsNot Nothing Then Con.Close()
        End Try
        ' errMsg keeps its initial "1" unless the Catch block replaced it.
        Return errMsg

    End Function
    ''' <summary>
    ''' The IBillPrint properties only store values in the matching Print_ fields for CreatePrint to
    ''' read.
    ''' </summary>
    Public Property StoreCode As Integer Implements IBillPrint.StoreCode
        Get
            Return Me.Print_StoreCode
        End Get
        Set(value As Integer)
            Me.Print_StoreCode = value
        End Set
    End Property
    Public Property TerminalNumber As Integer Implements IBillPrint.TerminalNumber
        Get
            Return Me.Print_TerminalNumber
        End Get
        Set(value As Integer)
            Me.Print_TerminalNumber = value
        End Set
    End Property
    Public Property TransactionDate As Date Implements IBillPrint.TransactionDate
        Get
            Return Me.Print_TransactionDate
        End Get
        Set(value As Date)
            Me.Print_TransactionDate = value
        End Set
    End Property
    Public Property TransactionNumber As Integer Implements IBillPrint.TransactionNumber
        Get
            Return Me.Print_TransactionNumber
        End Get
        Set(value As Integer)
            Me.Print_TransactionNumber = value
        End Set
    End Property
    Public Property TransactionSeries As String Implements IBillPrint.TransactionSeries
        Get
            Return Me.Print_TransactionSeries
        End Get
        Set(value As String)
            Me.Print_TransactionSeries = value
        End Set
    End Property
    ''' <summary>
    ''' CreatePrint writes back through this setter, turning "Bill" into "Estimate" and any other
    ''' value into "EstimateCopy".
    ''' </summary>
    Public Property Type As String Implements IBillPrint.Type
        Get
            Return Me.Print_Type
        End Get
        Set(value As String)
            Me.Print_Type = value
        End Set
    End Property
    Public Property FilePath As String Implements IBillPrint.FilePath
        Get
            Return Me.Print_FilePath
        End Get
        Set(value As String)
            Me.Print_FilePath = value
        End Set
    End Property
    Public Property Mode As String Implements IBillPrint.Mode
        Get
            Return Me.Print_Mode
        End Get
        Set(value As String)
            Me.Print_Mode = value
        End Set
    End Property
End Class
