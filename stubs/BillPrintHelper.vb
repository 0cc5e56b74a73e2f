' Stand-in for the web application's library Fennoren.Web.Util4BillPrint: reads the bill and the store's
' print texts from PostgreSQL. PostgreSQL builds the <BillInfo> XML; only the copy mode that AltaLin
' passes (2) is known, so the mode changes nothing here.
Imports System.Data.Common
Imports Fennoren.Web.Help

Namespace Fennoren.Web.Util4BillPrint
    Public Class BillPrintHelper
        Private Const BillKey As String = " WHERE store_code = @SCode AND series = @bSeries AND number = @bNumber AND bill_date = CAST(@bDate AS date)"

        ''' <summary>One BillHeader element for the bill whose SCode, bSeries, bNumber and bDate are in data.</summary>
        Public Shared Function GetBillCopyHeader4Print(con As DbConnection, data As Hashtable, mode As Integer) As String
            Return BillXml(con, data, "SELECT xmlelement(name ""BillInfo"", xmlagg(xmlelement(name ""BillHeader"", xmlattributes(" &
                "trans_id AS ""TransId"", bill_time AS ""BillTime"", customer_code AS ""CustomerCode"", salesman_code AS ""SalesmanCode"", " &
                "customer_name AS ""CustomerName"", address1 AS ""Address1"", address2 AS ""Address2"", address3 AS ""Address3"", " &
                "additional_information AS ""AdditionalInformation"", bill_amount AS ""BillAmount"", total_vat AS ""TotalVAT"", " &
                "amount_tendered AS ""AmountTendered"", balance_paid AS ""BalancePaid""))))::text FROM bill_headers" & BillKey)
        End Function

        ''' <summary>One Product element a line of that bill, in line order.</summary>
        Public Shared Function GetBillCopyDetail4Print(con As DbConnection, data As Hashtable, mode As Integer) As String
            Return BillXml(con, data, "SELECT xmlelement(name ""BillInfo"", xmlagg(xmlelement(name ""Product"", xmlattributes(" &
                "product_name AS ""ProductName"", mrp AS ""MRP"", quantity AS ""Quantity"", amount AS ""Amount"", discount AS ""Discount"", " &
                "product_level_discount AS ""ProductLevelDiscount"", p_discount_amt AS ""PDiscountAmt"", " &
                "COALESCE(to_char(expiry_date, 'DD/MM/YYYY'), '') AS ""ExpiryDate"", attribute1 AS ""Attribute1"", " &
                "tax_symbol AS ""TaxSymbol"", tax AS ""Tax"")) ORDER BY line_no))::text FROM bill_lines" & BillKey)
        End Function

        Public Shared Function GetBillItemHeader(storeCode As Integer, con As DbConnection) As String
            Return PrintText(storeCode, con, "ItemHeader")
        End Function

        Public Shared Function GetBillItemFooter(storeCode As Integer, con As DbConnection) As String
            Return PrintText(storeCode, con, "ItemFooter")
        End Function

        Public Shared Function GetSignatureText(storeCode As Integer, con As DbConnection) As String
            Return PrintText(storeCode, con, "SignatureText")
        End Function

        Public Shared Function GetSignatureAlignment(storeCode As Integer, con As DbConnection) As String
            Return PrintText(storeCode, con, "SignatureAlignment")
        End Function

        Public Shared Function GetBillFooterMessage1(storeCode As Integer, con As DbConnection) As String
            Return PrintText(storeCode, con, "FooterMessage1")
        End Function

        Public Shared Function GetBillFooterMessage2(storeCode As Integer, con As DbConnection) As String
            Return PrintText(storeCode, con, "FooterMessage2")
        End Function

        Public Shared Function GetBillFooterMessage3(storeCode As Integer, con As DbConnection) As String
            Return PrintText(storeCode, con, "FooterMessage3")
        End Function

        ''' <summary>Option 92's comma-separated decimal codes, such as "27,112,0,25,250", as those characters.</summary>
        Public Shared Function GetCashDrawerSeq(code As String) As String
            Return String.Concat(code.Split(","c).Select(Function(c) ChrW(CInt(c))))
        End Function

        Private Shared Function BillXml(con As DbConnection, data As Hashtable, sql As String) As String
            Dim cmd As DbCommand = con.CreateCommand()
            cmd.CommandText = sql
            For Each key As String In data.Keys
                Helper.AddParameter(cmd, key, data(key))
            Next
            Return Convert.ToString(cmd.ExecuteScalar())
        End Function

        Private Shared Function PrintText(storeCode As Integer, con As DbConnection, textName As String) As String
            Dim cmd As DbCommand = con.CreateCommand()
            cmd.CommandText = "SELECT text_value FROM store_print_texts WHERE store_code = @store AND text_name = @name"
            Helper.AddParameter(cmd, "store", storeCode)
            Helper.AddParameter(cmd, "name", textName)
            Return Convert.ToString(cmd.ExecuteScalar())
        End Function
    End Class
End Namespace
