Imports MySql.Data.MySqlClient
Imports POSTypeClass

' Does the front program's part: sets the staff logged in, opens the connection, and calls each
' job of the library for the example's sale (data.sql) and card (SynTSC_Config.xml).
Module Program
    ''' <summary>
    ''' Sets the shared staff ID before any library call is made, then runs the sale's calls in
    ''' order: pay, print, finalize, void, then print the void.
    ''' </summary>
    Sub Main()
        FrontUtil.clsUtilData.POSStaffData.iStaffID = 1
        Dim dbUtil As New POSMySQL.POSControl.CDBUtil
        Dim payment As New POSPaymentFunction.POSPaymentFunction
        ' Uses the connection string in the POSPAYMENT_DB environment variable when it is set,
        ' else the local default; the Using block closes the connection after all calls.
        Using conn As New MySqlConnection(If(Environment.GetEnvironmentVariable("POSPAYMENT_DB"), _
                "Server=127.0.0.1;Port=3306;Database=pospayment;Uid=pos;Pwd=pospass;SslMode=None;CharSet=utf8mb4"))
            conn.Open()
            ' TypeID is aliased as PayTypeID in the row handed on; Rows(0) throws if PayType has
            ' no row with TypeID 20.
            Dim rPayType As DataRow = dbUtil.List("Select TypeID as PayTypeID, PayTypeFunction From PayType Where TypeID = 20", conn).Rows(0)
            Dim payDetail As New List(Of PaymentDetail_Data)
            ' payDetail starts empty and is filled by the call; the last argument, 350, is the
            ' amount to pay, as the tests show with 500.
            Console.WriteLine("PayTypeFunction: " & payment.PayTypeFunction(dbUtil, conn, 101, 1, 1, 1, payDetail, rPayType, 7, 0, False, 350))
            For Each line As PaymentDetail_Data In payDetail
                Console.WriteLine($"  {line.PayTypeID} {line.DisplayName}: {line.PayAmount:0.00} (VAT {line.VATAmount:0.00}) {line.PayText}")
            Next

            Dim receipt As New List(Of PrintReceiptOrder_Data)
            Console.WriteLine("PrintReceiptPayTypeFunction: " & payment.PrintReceiptPayTypeFunction(dbUtil, conn, 101, 1, 1, 1, receipt, 1, True))
            PrintLines(receipt)
            Console.WriteLine("FinalizePayTypeFunction: " & payment.FinalizePayTypeFunction(dbUtil, conn, Nothing, 101, 1, 1, 1, 1))
            Console.WriteLine("VoidTransactionPayTypeFunction: " & payment.VoidTransactionPayTypeFunction(dbUtil, conn, 101, 1, 1, 1, 1, 1, "R0001"))
            ' Emptied so that the void receipt printed next holds only its own lines.
            receipt.Clear()
            Console.WriteLine("PrintReceiptPayTypeFunctionForVoid: " & payment.PrintReceiptPayTypeFunctionForVoid(dbUtil, conn, 101, 1, 1, 1, receipt, 1))
            PrintLines(receipt)
        End Using
    End Sub

    Private Sub PrintLines(ByVal receipt As List(Of PrintReceiptOrder_Data))
        For Each line As PrintReceiptOrder_Data In receipt
            ' Negative widths pad the text left-aligned to 14, 22 and 10 characters; longer text
            ' is not cut and pushes the later columns right.
            Console.WriteLine($"  [{line.LineType}] {line.ItemName,-14}{line.LeftText,-22}{line.CenterText,-10}{line.RightText}")
        Next
    End Sub
End Module
