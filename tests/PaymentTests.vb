Imports POSTypeClass
Imports Xunit

Public Class PaymentTests
    ''' <summary>
    ''' Of the four pay types only 20 has PayTypeFunction 1, and the others have 0; transaction 7
    ''' gets an order row, and computer 2 gets two session rows.
    ''' </summary>
    Private Const Data As String = _
        "Insert Into PayType (TypeID, DisplayName, PayTypeFunction) Values (1, 'Cash', 0), (20, 'TSC Purse', 1), (21, 'TSC Coupon', 0), (22, 'TSC Point', 0); " & _
        "Insert Into OrderTransactionFront Values (7, 1, '2026-12-16'); " & _
        "Insert Into Session (ComputerID, SessionDate) Values (2, '2026-12-16'), (2, '2026-12-16');"

    ''' <summary>
    ''' Pays 500 for transaction 7 on computer 1 with the chosen pay type, reading its row with
    ''' TypeID aliased as PayTypeID, as the example program does.
    ''' </summary>
    Private Function Pay(ByVal conn As MySql.Data.MySqlClient.MySqlConnection, ByVal list As List(Of PaymentDetail_Data), ByVal payTypeID As Integer) As Boolean
        Dim rPayType As DataRow = DbUtil.List("Select TypeID as PayTypeID, PayTypeFunction From PayType Where TypeID = " & payTypeID, conn).Rows(0)
        Return New POSPaymentFunction().PayTypeFunction(DbUtil, conn, 7, 1, 2, 1, list, rPayType, 7, 0, False, 500)
    End Function

    Private Shared Function Lines(ByVal list As List(Of PaymentDetail_Data)) As String()
        ' The 0.## format drops zero decimals, so 120.00 shows as 120, and a line with no text
        ' ends in a space, as in "1 130 ".
        Return list.Select(Function(p) $"{p.PayTypeID} {p.PayAmount:0.##} {p.PayText}").ToArray()
    End Function

    <Fact>
    Public Sub PaysByCardInCouponsPointsPurseAndCash()
        HoldCard("9876543210")
        Using conn = OpenWith(Data)
            Dim list As New List(Of PaymentDetail_Data)
            Assert.True(Pay(conn, list, 20))
            ' With 500 to pay, the Coffee coupons cover 3 × 50 = 150 (10 would fit but only 3 are
            ' held), leaving 350; points cover 100 × 1, leaving 250; the purse gives all 120; and
            ' the remaining 130 falls to cash.
            Assert.Equal({"20 120 9876543210", "21 150 TSC Coupon 9876543210 Coffee", "22 100 TSC Point 9876543210", "1 130 "}, Lines(list))
            ' 2-7 joins totalSession (2) and the transaction (7) with a dash; the new purse is
            ' 120.00 − 120.00 = 0.00.
            Assert.Equal({"7,1,T01,2-7,9876543210,120.00,0.00"}, Rows(conn, "Select * From TSC_PaymentTransaction"))
            Assert.Equal({"7,1,1,Coffee,2027/01/31,3,0"}, Rows(conn, "Select * From TSC_RedeemCouponDetail"))
            Assert.Equal({"7,1,1,100,0"}, Rows(conn, "Select * From TSC_RedeemPointDetail"))
        End Using
    End Sub

    <Fact>
    Public Sub PayTypeWithoutOptionalColumnsGivesTheSameLines()
        HoldCard("9876543210")
        ' The temporary PayType copies the seeded rows and hides the real table for this
        ' connection, so the optional columns can be dropped without touching the shared schema.
        Using conn = OpenWith(Data & "Create Temporary Table PayType Select * From PayType; " & _
                              "Alter Table PayType Drop MinimumCanPayPrice, Drop MaximumCanPayPrice, Drop NoPrintReceiptCopy, Drop IsVoidFromEDC, Drop PayTypeProperty;")
            Dim list As New List(Of PaymentDetail_Data)
            Assert.True(Pay(conn, list, 20))
            Assert.Equal({"20 120 9876543210", "21 150 TSC Coupon 9876543210 Coffee", "22 100 TSC Point 9876543210", "1 130 "}, Lines(list))
        End Using
    End Sub

    <Fact>
    Public Sub NoCardOnTheReaderPaysNothing()
        HoldCard("")
        Using conn = OpenWith(Data)
            Dim list As New List(Of PaymentDetail_Data) From {New PaymentDetail_Data With {.PayTypeID = 1, .PayAmount = 10}}
            Assert.False(Pay(conn, list, 20))
            ' The line already in the list is left as it was when no card is on the reader.
            Assert.Equal({"1 10 "}, Lines(list))
            Assert.Empty(Rows(conn, "Select * From TSC_PaymentTransaction"))
            Assert.Empty(Rows(conn, "Select * From TSC_RedeemCouponDetail"))
        End Using
    End Sub

    <Fact>
    Public Sub OtherPayTypeFunctionIsNotPaid()
        HoldCard("9876543210")
        Using conn = OpenWith(Data)
            Dim list As New List(Of PaymentDetail_Data)
            ' Pay type 21 has PayTypeFunction 0, so nothing is paid and no line is added.
            Assert.False(Pay(conn, list, 21))
            Assert.Empty(list)
        End Using
    End Sub

    <Fact>
    Public Sub VoidsTheCardPayment()
        HoldCard("9876543210")
        Using conn = OpenWith(Data)
            Pay(conn, New List(Of PaymentDetail_Data), 20)
            Assert.True(New POSPaymentFunction().VoidTransactionPayTypeFunction(DbUtil, conn, 7, 1, 2, 1, 5, 1, "R0001"))
            Assert.Equal({"7,1,T01,2-7,9876543210,R0001"}, Rows(conn, "Select * From TSC_VoidTransaction"))
        End Using
    End Sub

    <Fact>
    Public Sub VoidWithoutCardPaymentOrOfOtherFunctionFails()
        HoldCard("9876543210")
        Using conn = OpenWith(Data)
            ' Fails here because no card payment has yet been recorded for transaction 7.
            Assert.False(New POSPaymentFunction().VoidTransactionPayTypeFunction(DbUtil, conn, 7, 1, 2, 1, 5, 1, "R0001"))
            Pay(conn, New List(Of PaymentDetail_Data), 20)
            ' Differs from the passing void call only in its sixth argument, 2 instead of 1.
            Assert.False(New POSPaymentFunction().VoidTransactionPayTypeFunction(DbUtil, conn, 7, 1, 2, 1, 5, 2, "R0001"))
            Assert.Empty(Rows(conn, "Select * From TSC_VoidTransaction"))
        End Using
    End Sub
End Class
