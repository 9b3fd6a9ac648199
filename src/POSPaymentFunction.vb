' Runs the extra steps behind a pay type's PayTypeFunction code for a point-of-sale transaction;
' code 1 drives the SynTSC_PaymentModule card library. For a payment, PayByThaiSmartCard has the
' library charge the amount due, then turns the purse, coupon, point and extra-cash amounts it
' reports into entries in the caller's payment detail list. For printing,
' CreatePrintReceiptDataForTSCDetail reads the stored card transaction, redemption, issue and
' footer rows and appends receipt lines, flipping signs and rebuilding balances when printing a
' void. The payment and void paths build the library object in the same order: count the day's
' sessions, load the module's XML config, then construct it. Every database read goes through the
' one OtherPaymentSQL object made in the constructor.
Imports System.Data
Imports System.Data.OleDb
Imports Microsoft.VisualBasic
Imports MySql.Data.MySqlClient
Imports System.Windows.Forms
Imports POSTypeClass
Imports System.Xml.XPath
Imports SynTSC_PaymentModule
Imports POSMySQL
Imports FrontUtil
Imports pRoMiSeUtil

Public Class POSPaymentFunction

    ''' <summary>
    ''' Length cap for the coupon payment text built in PayByThaiSmartCard; the purse and point
    ''' texts are not cut to it.
    ''' </summary>
    Private Const TSC_PAYLINEMAXLENGTH = 100

    ''' <summary>
    ''' Query helper shared by every method here; New always sets it, so the methods use it without
    ''' a Nothing check.
    ''' </summary>
    Private clsOtherPaymentSQL As OtherPaymentSQL

    Sub New()
        clsOtherPaymentSQL = New OtherPaymentSQL
    End Sub

    ''' <summary>
    ''' Dispatches on the pay type row's PayTypeFunction column, and only code 1 has a case. For any
    ''' other code no Return runs, so the caller gets the Boolean default, False, and the detail
    ''' list is left as it was.
    ''' </summary>
    Public Function PayTypeFunction(ByVal dbUtil As POSMySQL.POSControl.CDBUtil, ByVal conn As MySqlConnection, _
                                    ByVal transID As Integer, ByVal comID As Integer, ByVal currentComID As Integer, ByVal shopID As Integer, _
                                    ByVal arrayPayDetail As List(Of POSTypeClass.PaymentDetail_Data), ByVal rPayType As DataRow, _
                                    ByVal shopVAT As Decimal, ByVal isTouchScreen As Integer, _
                                    ByVal isMultiplePayment As Boolean, ByVal totalPayPrice As Decimal) As Boolean

        Select Case rPayType("PayTypeFunction")

            Case 1      'Thai Smart Card
                Return PayByThaiSmartCard(dbUtil, conn, transID, comID, currentComID, shopID, arrayPayDetail, rPayType, shopVAT, totalPayPrice)

        End Select

    End Function

    ''' <summary>
    ''' Sale receipt path: calls the shared builder with isForVoid False, so amounts print as taken
    ''' from the card and balances as they stand after the sale.
    ''' </summary>
    Public Function PrintReceiptPayTypeFunction(ByVal dbUtil As POSMySQL.POSControl.CDBUtil, ByVal conn As MySqlConnection, _
                                                ByVal transID As Integer, ByVal comID As Integer, ByVal currentComID As Integer, ByVal shopID As Integer, _
                                                ByVal arrayPrintReceipt As List(Of POSTypeClass.PrintReceiptOrder_Data), _
                                                ByVal payTypeFunction As Integer, ByVal isAtFront As Boolean) As Integer

        Select Case payTypeFunction

            Case 1
                Call CreatePrintReceiptDataForTSCDetail(dbUtil, conn, transID, comID, currentComID, shopID, arrayPrintReceipt, isAtFront, False)

        End Select

    End Function


    ''' <summary>
    ''' Void receipt path: the same builder with isForVoid True, which prints amounts with the
    ''' opposite sign and balances as they were before the sale.
    ''' </summary>
    Public Function PrintReceiptPayTypeFunctionForVoid(ByVal dbUtil As POSMySQL.POSControl.CDBUtil, ByVal conn As MySqlConnection, _
                                                ByVal transID As Integer, ByVal comID As Integer, ByVal currentComID As Integer, ByVal shopID As Integer, _
                                                ByVal arrayPrintReceipt As List(Of POSTypeClass.PrintReceiptOrder_Data), _
                                                ByVal payTypeFunction As Integer) As Integer

        Select Case payTypeFunction

            Case 1
                Call CreatePrintReceiptDataForTSCDetail(dbUtil, conn, transID, comID, currentComID, shopID, arrayPrintReceipt, False, True)

        End Select

    End Function

    Public Function FinalizePayTypeFunction(ByVal dbUtil As POSMySQL.POSControl.CDBUtil, ByVal conn As MySqlConnection, ByVal dbTrans As MySqlTransaction, _
                                            ByVal transID As Integer, ByVal comID As Integer, ByVal currentComID As Integer, ByVal shopID As Integer, _
                                            ByVal payTypeFunction As Integer) As Integer

        Select Case payTypeFunction

            Case 1
        End Select

    End Function

    ''' <summary>
    ''' Linear scan that returns the index of the first row whose PayTypeID matches, so with
    ''' duplicates the earliest row wins. For example, rows with PayTypeID 1, 7 and 8 and a lookup
    ''' of 8 give 2. When no row matches the result is -1.
    ''' </summary>
    Private Function GetPaymentTypeIndexInDataTable(ByVal dtPayment As DataTable, ByVal payTypeID As Integer) As Integer

        For c As Integer = 0 To dtPayment.Rows.Count - 1
            If dtPayment.Rows(c)("PayTypeID") = payTypeID Then
                Return c
            End If
        Next

        Return -1
    End Function

    ''' <summary>
    ''' Returns False only when the library's payment command fails, and then adds nothing to
    ''' arrayPayDetail. Otherwise it adds up to four entries and returns True. It assumes the purse,
    ''' coupon and point pay types have consecutive IDs starting at this row's PayTypeID.
    ''' </summary>
    Private Function PayByThaiSmartCard(ByVal dbUtil As POSMySQL.POSControl.CDBUtil, ByVal conn As MySqlConnection, _
                                        ByVal transID As Integer, ByVal comID As Integer, ByVal currentComID As Integer, ByVal shopID As Integer, _
                                        ByVal arrayPayDetail As List(Of POSTypeClass.PaymentDetail_Data), ByVal rPayType As DataRow, _
                                        ByVal shopVAT As Decimal, ByVal totalPayPrice As Decimal) As Boolean

        Dim xReturnConnectTSC As New SynTSC_PaymentModule.TSC_PaymentTransaction

        Dim tscErrMessage As String() = New String() {}
        Dim clsTSC As SynTSC_PaymentModule.SynTSC_PaymentLib
        Dim totalSession As Integer
        Dim newPayTypeID As Integer

        Dim payLineText As String
        Dim dtPayment As DataTable
        Dim paymentTypeIndex As Integer
        Dim c As Integer

        Dim returnPayThaismartCard As Decimal


        ' The day's session count is one of the values the library constructor needs, so it is
        ' read first. The module's config XML is then loaded on every payment, before the library
        ' object is created.
        totalSession = clsOtherPaymentSQL.GetTotalSessionInDay(conn, transID, comID, currentComID)
        Call SynTSC_PaymentModule.ClassLib.LoadConfigXml()
        clsTSC = New SynTSC_PaymentLib(Nothing, conn, dbUtil, comID, transID, totalSession, FrontUtil.clsUtilData.POSStaffData.iStaffID)
        ' The command gets the amount due. It reports how that amount was split across purse,
        ' coupons, points and extra cash through the fields of xReturnConnectTSC, which the steps
        ' below read.
        If Not clsTSC.SynTSC_PaymentCommand(totalPayPrice, True, xReturnConnectTSC, returnPayThaismartCard, tscErrMessage) Then

            Return False

        End If

        ' Base ID for the three card pay types. For example, a base of 20 means purse 20, coupon
        ' 21 and point 22.
        newPayTypeID = rPayType("PayTypeID")
        ' One table holds the rows for all three card pay types, so each part below only needs an
        ' index into it.
        dtPayment = clsOtherPaymentSQL.GetTSCAndCashPaymentDetail(conn, newPayTypeID, newPayTypeID + 1, newPayTypeID + 2)

        ' Each part is recorded only when its amount is above zero, so a part the card did not use
        ' adds no entry.
        If (xReturnConnectTSC.fPayPurse > 0) Then
            paymentTypeIndex = GetPaymentTypeIndexInDataTable(dtPayment, newPayTypeID)

            ' The purse entry uses the card number alone as its text.
            Call POSTypeClass.PaymentDetail_Data.InsertOrUpdatePayByCMCashCouponAndOtherDetailInList(arrayPayDetail, dtPayment, paymentTypeIndex, xReturnConnectTSC.fPayPurse, _
                                                                                                     xReturnConnectTSC.szSVC_CardNo, shopVAT)

        End If

        If (xReturnConnectTSC.fTotalBahtPayCoupon > 0) Then
            paymentTypeIndex = GetPaymentTypeIndexInDataTable(dtPayment, newPayTypeID + 1)

            ' The coupon text starts with the fixed prefix, then the card number and a space, then
            ' the coupon names.
            payLineText = "TSC Coupon "
            payLineText = payLineText & xReturnConnectTSC.szSVC_CardNo & " "
            For c = 0 To xReturnConnectTSC.xRedeemCouponDetail.Count - 1
                ' Coupon names follow the card number, each one ending in ", ".
                payLineText = payLineText & xReturnConnectTSC.xRedeemCouponDetail(c).szCouponName & ", "
            Next
            If xReturnConnectTSC.xRedeemCouponDetail.Count > 0 Then
                ' This removes the trailing ", " left by the loop. For example,
                ' "TSC Coupon No A, B, " becomes "TSC Coupon No A, B". It runs only when at least one
                ' coupon was added, so a line with no coupons keeps its full text.
                payLineText = Mid(payLineText, 1, Len(payLineText) - 2)
            End If
            ' The coupon line keeps at most its first 100 characters.
            payLineText = Mid(payLineText, 1, TSC_PAYLINEMAXLENGTH)

            ' Records the total coupon amount under the coupon pay type (base ID + 1), with the
            ' trimmed text.
            Call POSTypeClass.PaymentDetail_Data.InsertOrUpdatePayByCMCashCouponAndOtherDetailInList(arrayPayDetail, dtPayment, paymentTypeIndex, xReturnConnectTSC.fTotalBahtPayCoupon, _
                                                                payLineText, shopVAT)

        End If

        ' Point part, recorded under the base ID + 2.
        If (xReturnConnectTSC.fTotalBahtPayPoint > 0) Then
            paymentTypeIndex = GetPaymentTypeIndexInDataTable(dtPayment, newPayTypeID + 2)

            ' The point text is the prefix plus the card number. Unlike the coupon text, it is not
            ' cut to the length cap.
            payLineText = "TSC Point " & xReturnConnectTSC.szSVC_CardNo
            Call POSTypeClass.PaymentDetail_Data.InsertOrUpdatePayByCMCashCouponAndOtherDetailInList(arrayPayDetail, dtPayment, paymentTypeIndex, xReturnConnectTSC.fTotalBahtPayPoint, _
                                                                payLineText, shopVAT)

        End If

        'Extra amount paid by cash
        If (xReturnConnectTSC.fExtraBahtPayCash > 0) Then

            ' Any extra amount the customer pays in cash goes on the ordinary cash type (PayTypeID
            ' 1). That is why the lookup always includes PayTypeID 1.
            paymentTypeIndex = GetPaymentTypeIndexInDataTable(dtPayment, 1)
            ' The cash part goes through the cash helper rather than the helper used for the card
            ' parts.
            Call POSTypeClass.PaymentDetail_Data.InsertOrUpdatePayByCashDetailInList(arrayPayDetail, dtPayment, paymentTypeIndex, _
                                                                                     xReturnConnectTSC.fExtraBahtPayCash, 0, shopVAT)

        End If

        ' Reached once every positive part has been added to the list.
        Return True

    End Function

    ''' <summary>
    ''' Appends, in order: a terminal and trace line, a header, the card number, a column header,
    ''' one row per redeemed coupon, one per redeemed point record, the purse row, an issued section
    ''' only when something was issued, a separator, and then the footer text lines. It always
    ''' returns True.
    ''' </summary>
    Private Function CreatePrintReceiptDataForTSCDetail(ByVal dbUtil As POSMySQL.POSControl.CDBUtil, ByVal conn As MySqlConnection, _
                                                        ByVal transID As Integer, ByVal comID As Integer, ByVal currentComID As Integer, ByVal shopID As Integer, _
                                                        ByVal arrayPrintReceipt As List(Of POSTypeClass.PrintReceiptOrder_Data), _
                                                        ByVal isAtFront As Boolean, ByVal isForVoid As Boolean) As Boolean

        ' This transaction table is read for both sales and voids, because its first row supplies
        ' the purse amounts either way; for a void, the identifiers printed in the header come
        ' from the void record instead.
        Dim dtTSC As DataTable = clsOtherPaymentSQL.GetTSCPaymentTransaction(conn, transID, comID)
        Dim dtTSCVoid As DataTable
        Dim oldPurse, newPurse As Decimal
        Dim dtCoupon, dtPoint As DataTable
        Dim i As Integer
        Dim lineType, lineData, lineDataExpDate, lineDataQty, lineDataTotal As String
        Dim termID, tracNo, cardNo As String

        ' Empty defaults let the header lines print even when there is no row or a column is
        ' DBNull.
        termID = ""
        tracNo = ""
        cardNo = ""


        ' A void prints the terminal, trace and card numbers from the void transaction record, not
        ' from the original payment.
        If isForVoid = True Then
            dtTSCVoid = clsOtherPaymentSQL.GetTSCVoidTransaction(conn, transID, comID)

            If dtTSCVoid.Rows.Count > 0 Then
                If Not IsDBNull(dtTSCVoid.Rows(0)("TerminalID")) Then
                    termID = dtTSCVoid.Rows(0)("TerminalID")
                End If
                If Not IsDBNull(dtTSCVoid.Rows(0)("TSC_TransactionNo")) Then
                    tracNo = dtTSCVoid.Rows(0)("TSC_TransactionNo")
                End If
                If Not IsDBNull(dtTSCVoid.Rows(0)("SVC_CardNo")) Then
                    cardNo = dtTSCVoid.Rows(0)("SVC_CardNo")
                End If
            End If
        Else
            dtTSCVoid = New DataTable

            If dtTSC.Rows.Count > 0 Then
                If Not IsDBNull(dtTSC.Rows(0)("TerminalID")) Then
                    termID = dtTSC.Rows(0)("TerminalID")
                End If
                If Not IsDBNull(dtTSC.Rows(0)("TSC_TransactionNo")) Then
                    tracNo = dtTSC.Rows(0)("TSC_TransactionNo")
                End If
                If Not IsDBNull(dtTSC.Rows(0)("SVC_CardNo")) Then
                    cardNo = dtTSC.Rows(0)("SVC_CardNo")
                End If
            End If
        End If

        ' With termID "T01" and tracNo "55", this gives "TID#T01   Trac#55", with three spaces
        ' before Trac#.
        lineData = "TID#" & termID & "   Trac#" & tracNo
        arrayPrintReceipt.Add(POSTypeClass.PrintReceiptOrder_Data.NewReceiptData(9, 3, lineData, "", ""))

        lineData = "---- ข้อมูลบัตร Smart Purse ----"
        arrayPrintReceipt.Add(POSTypeClass.PrintReceiptOrder_Data.NewReceiptData(3, 3, "", lineData, ""))

        lineData = "หมายเลขบัตร " & cardNo
        arrayPrintReceipt.Add(POSTypeClass.PrintReceiptOrder_Data.NewReceiptData(3, 3, "", lineData, ""))

        ' With no transaction row, both purse values are 0, so the purse row prints 0.00 in both
        ' columns.
        If Not dtTSC.Rows.Count = 0 Then
            ' oldPurse holds the PayPurse column. The purse row shows it as this transaction's
            ' change and adds it back onto NewPurse for a void.
            oldPurse = dtTSC.Rows(0)("PayPurse")
            newPurse = dtTSC.Rows(0)("NewPurse")
        Else
            oldPurse = 0
            newPurse = 0
        End If

        ' Redemption rows tie the coupons and points used to this transaction and computer.
        dtCoupon = clsOtherPaymentSQL.GetTSCRedeemCoupon(conn, transID, comID)
        dtPoint = clsOtherPaymentSQL.GetTSCRedeemPoint(conn, transID, comID)

        ' The column header label differs between a sale and a void, so one receipt layout serves
        ' both.
        If isForVoid = False Then
            lineType = "จ่าย"
        Else
            lineType = "คืน"
        End If

        lineDataExpDate = "Exp."
        lineDataQty = "ครั้งนี้"
        lineDataTotal = "คงเหลือ"
        ' The column header rows use the same argument layout as the data rows below them: expiry,
        ' change, then balance.
        arrayPrintReceipt.Add(POSTypeClass.PrintReceiptOrder_Data.NewReceiptData(11, 3, lineDataExpDate, lineDataQty, lineDataTotal, lineType, False))


        For i = 0 To dtCoupon.Rows.Count - 1
            If Not IsDBNull(dtCoupon.Rows(i)("CouponName")) Then
                lineType = dtCoupon.Rows(i)("CouponName")
            Else
                lineType = ""
            End If

            ' A DBNull expiry is overwritten with "" in the table itself, so GetPrintExpireDate
            ' receives a string and returns "" for it.
            If IsDBNull(dtCoupon.Rows(i)("ExpireDate")) Then
                dtCoupon.Rows(i)("ExpireDate") = ""
            End If

            lineDataExpDate = GetPrintExpireDate(dtCoupon.Rows(i)("ExpireDate"))

            If isForVoid = False Then
                ' For a sale the used quantity gets a "-" and the balance is NewQtyCoupon as
                ' stored. For a void with numeric columns Redeem 2 and New 3, the row shows "+2"
                ' and a balance of 5, the count before the sale.
                lineDataQty = "-" & dtCoupon.Rows(i)("RedeemQtyCoupon")
                lineDataTotal = dtCoupon.Rows(i)("NewQtyCoupon")
            Else
                lineDataQty = "+" & dtCoupon.Rows(i)("RedeemQtyCoupon")
                lineDataTotal = dtCoupon.Rows(i)("NewQtyCoupon") + dtCoupon.Rows(i)("RedeemQtyCoupon")
            End If


            arrayPrintReceipt.Add(POSTypeClass.PrintReceiptOrder_Data.NewReceiptData(11, _
                                                                                    3, _
                                                                                    lineDataExpDate, _
                                                                                    lineDataQty, _
                                                                                    lineDataTotal, _
                                                                                    lineType, _
                                                                                    False))

        Next

        ' Point rows have no expiry and follow the same sign and balance rule as the coupon rows
        ' above, using the point columns.
        For i = 0 To dtPoint.Rows.Count - 1
            lineType = "Point(แต้ม)"
            lineDataExpDate = ""
            If isForVoid = False Then
                lineDataQty = "-" & dtPoint.Rows(i)("RedeemQtyPoint")
                lineDataTotal = dtPoint.Rows(i)("NewQtyPoint")
            Else
                lineDataQty = "+" & dtPoint.Rows(i)("RedeemQtyPoint")
                ' Void balance adds the redeemed points back. For example, RedeemQtyPoint 100 and
                ' NewQtyPoint 400 print "+100" and 500.
                lineDataTotal = dtPoint.Rows(i)("NewQtyPoint") + dtPoint.Rows(i)("RedeemQtyPoint")
            End If

            arrayPrintReceipt.Add(POSTypeClass.PrintReceiptOrder_Data.NewReceiptData(11, _
                                                                                    3, _
                                                                                    lineDataExpDate, _
                                                                                    lineDataQty, _
                                                                                    lineDataTotal, _
                                                                                    lineType, _
                                                                                    False))

        Next

        ' Purse line
        lineType = "Purse(บาท)"
        lineDataExpDate = ""

        ' With oldPurse 150.5 and newPurse 849.5, a sale prints "-150.50" and "849.50", and a void
        ' prints "+150.50" and "1,000.00". Format supplies the minus sign; for a void the "+" is
        ' added by hand.
        If isForVoid = False Then
            lineDataQty = Format(-oldPurse, "#,##0.00")
            lineDataTotal = Format(newPurse, "#,##0.00")
        Else
            lineDataQty = "+" & Format(oldPurse, "#,##0.00")
            lineDataTotal = Format(newPurse + oldPurse, "#,##0.00")
        End If


        arrayPrintReceipt.Add(POSTypeClass.PrintReceiptOrder_Data.NewReceiptData(4, _
                                                                                    3, _
                                                                                    lineType, _
                                                                                    lineDataQty, _
                                                                                    lineDataTotal))

        ' Issued coupons and points are what the transaction gave the card; the section below is
        ' printed only if either table has rows.
        dtCoupon = clsOtherPaymentSQL.GetTSCIssueCoupon(conn, transID, comID)
        dtPoint = clsOtherPaymentSQL.GetTSCIssuePoint(conn, transID, comID)

        If dtCoupon.Rows.Count > 0 Or dtPoint.Rows.Count > 0 Then

            arrayPrintReceipt.Add(POSTypeClass.PrintReceiptOrder_Data.NewReceiptData(8, _
                                                                                    3, _
                                                                                    "", "", _
                                                                                    ""))

            ' The section's column label changes for a void in the same way as the redemption
            ' header above.
            If isForVoid = False Then
                lineType = "ได้รับ"
            Else
                lineType = "คืนที่ได้รับมา"
            End If

            lineDataExpDate = "Exp."
            lineDataQty = "จำนวน"
            lineDataTotal = "รวม"
            arrayPrintReceipt.Add(POSTypeClass.PrintReceiptOrder_Data.NewReceiptData(11, 3, lineDataExpDate, lineDataQty, lineDataTotal, lineType, False))

            For i = 0 To dtCoupon.Rows.Count - 1

                If Not IsDBNull(dtCoupon.Rows(i)("CouponName")) Then
                    lineType = dtCoupon.Rows(i)("CouponName")
                Else
                    lineType = ""
                End If

                If IsDBNull(dtCoupon.Rows(i)("ExpireDate")) Then
                    dtCoupon.Rows(i)("ExpireDate") = ""
                End If

                lineDataExpDate = GetPrintExpireDate(dtCoupon.Rows(i)("ExpireDate"))


                If isForVoid = False Then
                    ' Issued rows use the opposite signs to redeemed rows. On a void with numeric
                    ' columns IssueQtyCoupon 1 and NewQtyCoupon 4, the row shows "-1" and a
                    ' balance of 3, taking back what the sale gave.
                    lineDataQty = "+" & dtCoupon.Rows(i)("IssueQtyCoupon")
                    lineDataTotal = dtCoupon.Rows(i)("NewQtyCoupon")
                Else
                    lineDataQty = "-" & dtCoupon.Rows(i)("IssueQtyCoupon")
                    lineDataTotal = dtCoupon.Rows(i)("NewQtyCoupon") - dtCoupon.Rows(i)("IssueQtyCoupon")
                End If
                arrayPrintReceipt.Add(POSTypeClass.PrintReceiptOrder_Data.NewReceiptData(11, _
                                                                    3, _
                                                                    lineDataExpDate, _
                                                                    lineDataQty, _
                                                                    lineDataTotal, _
                                                                    lineType, _
                                                                    False))
            Next

            For i = 0 To dtPoint.Rows.Count - 1

                ' The label is chosen per row inside the loop but depends only on isForVoid, so
                ' every issued point row gets the same label.
                If isForVoid = False Then
                    lineType = "Point ที่ได้"
                Else
                    lineType = "Point ที่คืน"
                End If

                lineDataExpDate = ""
                If isForVoid = False Then
                    lineDataQty = "+" & dtPoint.Rows(i)("IssueQtyPoint")
                    lineDataTotal = dtPoint.Rows(i)("NewQtyPoint")
                Else
                    lineDataQty = "-" & dtPoint.Rows(i)("IssueQtyPoint")
                    ' Void balance subtracts the issued points. For example, IssueQtyPoint 50 and
                    ' NewQtyPoint 450 print "-50" and 400.
                    lineDataTotal = dtPoint.Rows(i)("NewQtyPoint") - dtPoint.Rows(i)("IssueQtyPoint")
                End If
                arrayPrintReceipt.Add(POSTypeClass.PrintReceiptOrder_Data.NewReceiptData(11, _
                                                                    3, _
                                                                    lineDataExpDate, _
                                                                    lineDataQty, _
                                                                    lineDataTotal, _
                                                                    lineType, _
                                                                    False))
            Next
        End If

        ' The separator is always appended, whether or not the issued section printed, just before
        ' the footer.
        arrayPrintReceipt.Add(POSTypeClass.PrintReceiptOrder_Data.NewReceiptData(6, _
                                                                                    3, _
                                                                                    "", "", _
                                                                                    ""))

        ' dtTSC is reused for the footer rows, since its purse values were already read. Footer
        ' rows with a DBNull LineText add no line.
        dtTSC = clsOtherPaymentSQL.GetTSCReceiptFooter(conn, transID, comID)
        For i = 0 To dtTSC.Rows.Count - 1
            If Not IsDBNull(dtTSC.Rows(i)("LineText")) Then
                lineData = dtTSC.Rows(i)("LineText")
                arrayPrintReceipt.Add(POSTypeClass.PrintReceiptOrder_Data.NewReceiptData(3, _
                                                                        3, _
                                                                        "", lineData, _
                                                                        ""))

            End If
        Next

        ' No branch here returns False, so the result carries no failure signal.
        Return True

    End Function

    ''' <summary>
    ''' Expects year/month/day text separated by "/" and reformats it as two-digit day, month and
    ''' year. Empty text, any part count other than three, or parts that do not make a valid date
    ''' all give "".
    ''' </summary>
    Private Function GetPrintExpireDate(ByVal expDateText As String) As String
        Dim dExpDate As Date
        Dim vExpDate As String
        Dim sParam As String()
        Dim yearStr As String
        Dim monthStr As String
        Dim dayStr As String

        If expDateText = "" Then Return ""

        sParam = Microsoft.VisualBasic.Split(expDateText, "/")
        If sParam.Length = 3 Then
            yearStr = sParam(0)
            monthStr = sParam(1)
            dayStr = sParam(2)

            Try
                ' The string parts are converted to Integer when the Date is constructed. A
                ' non-numeric part or an out-of-range value, such as month 13, throws inside this
                ' Try and ends as "".
                dExpDate = New Date(yearStr, monthStr, dayStr)
                vExpDate = Format(dExpDate, "dd/MM/yy")
            Catch ex As Exception
                vExpDate = ""
            End Try
        Else
            Return ""
        End If

        Return vExpDate
    End Function

    ''' <summary>
    ''' Only code 1 does any work. It builds the card library the same way as the payment path and
    ''' returns the library's void result for receiptNo; any other code falls through to the Boolean
    ''' default, False.
    ''' </summary>
    Public Function VoidTransactionPayTypeFunction(ByVal dbUtil As POSMySQL.POSControl.CDBUtil, ByVal conn As MySqlConnection, _
                                                    ByVal transID As Integer, ByVal comID As Integer, ByVal currentComID As Integer, ByVal shopID As Integer, ByVal voidStaffID As Integer, _
                                                    ByVal payTypeFunction As Integer, ByVal receiptNo As String) As Boolean

        Dim totalSession As Integer
        Dim clsTSC As SynTSC_PaymentModule.SynTSC_PaymentLib

        Select Case payTypeFunction

            Case 1

                totalSession = clsOtherPaymentSQL.GetTotalSessionInDay(conn, transID, comID, currentComID)
                Call SynTSC_PaymentModule.ClassLib.LoadConfigXml()
                ' The staff ID comes from FrontUtil's current staff data, as in the payment path;
                ' the session count and config load above follow the same order as that path.
                clsTSC = New SynTSC_PaymentLib(Nothing, conn, dbUtil, comID, transID, totalSession, FrontUtil.clsUtilData.POSStaffData.iStaffID)
                Return clsTSC.SynTSC_VoidPaymentCommand(receiptNo)

        End Select


    End Function

End Class
