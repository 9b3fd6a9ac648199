Imports POSTypeClass
Imports Xunit

Public Class ReceiptTests
    ''' <summary>
    ''' One row per card table for transaction 7 on computer 1; a NULL coupon expiry and a NULL
    ''' footer line test the empty cases.
    ''' </summary>
    Private Const Data As String = _
        "Insert Into TSC_PaymentTransaction Values (7, 1, 'T01', '000123', '9876543210', 1500.50, 2350); " & _
        "Insert Into TSC_VoidTransaction Values (7, 1, 'T09', '000124', '9876543210', NULL); " & _
        "Insert Into TSC_RedeemCouponDetail Values (7, 1, 1, 'Coffee', NULL, 2, 3), (7, 1, 2, 'Cake', '2027/01/31', 1, 0); " & _
        "Insert Into TSC_RedeemPointDetail Values (7, 1, 1, 40, 60); " & _
        "Insert Into TSC_IssueCouponDetail Values (7, 1, 1, 'Tea', '2027/02/28', 4, 10); " & _
        "Insert Into TSC_TransactionFooter Values (7, 1, 0, 'Line0'), (7, 1, 1, NULL), (7, 1, 2, 'Thank you');"

    Private Shared Function Receipt(ByVal sql As String, ByVal isForVoid As Boolean) As String()
        Dim list As New List(Of PrintReceiptOrder_Data)
        Using conn = OpenWith(sql)
            If isForVoid Then
                Call New POSPaymentFunction().PrintReceiptPayTypeFunctionForVoid(DbUtil, conn, 7, 1, 1, 1, list, 1)
            Else
                Call New POSPaymentFunction().PrintReceiptPayTypeFunction(DbUtil, conn, 7, 1, 1, 1, list, 1, True)
            End If
        End Using
        ' Flattens each receipt line into its fields joined by bars, so that whole receipts
        ' compare as string arrays.
        Return list.Select(Function(l) $"{l.LineType}|{l.NoOfColumn}|{l.LeftText}|{l.CenterText}|{l.RightText}|{l.ItemName}|{l.ItemFlag}").ToArray()
    End Function

    <Fact>
    Public Sub PrintsTheSaleSection()
        ' The sale row prints purse −1,500.50 and balance 2,350.00; Coffee's NULL expiry prints
        ' empty and Cake's 2027/01/31 prints 31/01/27; the NULL footer row is left out.
        Assert.Equal({"9|3|TID#T01   Trac#000123||||False", "3|3||---- ข้อมูลบัตร Smart Purse ----|||False", "3|3||หมายเลขบัตร 9876543210|||False",
                      "11|3|Exp.|ครั้งนี้|คงเหลือ|จ่าย|False", "11|3||-2|3|Coffee|False", "11|3|31/01/27|-1|0|Cake|False", "11|3||-40|60|Point(แต้ม)|False",
                      "4|3|Purse(บาท)|-1,500.50|2,350.00||False", "8|3|||||False", "11|3|Exp.|จำนวน|รวม|ได้รับ|False", "11|3|28/02/27|+4|10|Tea|False",
                      "6|3|||||False", "3|3||Line0|||False", "3|3||Thank you|||False"}, Receipt(Data, False))
    End Sub

    <Fact>
    Public Sub PrintsTheVoidSection()
        ' The void section prints amounts with + and the balances before the sale: Coffee 3 + 2 =
        ' 5, Cake 0 + 1 = 1, points 60 + 40 = 100 and purse 2,350 + 1,500.50 = 3,850.50, while the
        ' issued Tea is taken back, 10 − 4 = 6; the header uses the void row's T09 and 000124.
        Assert.Equal({"9|3|TID#T09   Trac#000124||||False", "3|3||---- ข้อมูลบัตร Smart Purse ----|||False", "3|3||หมายเลขบัตร 9876543210|||False",
                      "11|3|Exp.|ครั้งนี้|คงเหลือ|คืน|False", "11|3||+2|5|Coffee|False", "11|3|31/01/27|+1|1|Cake|False", "11|3||+40|100|Point(แต้ม)|False",
                      "4|3|Purse(บาท)|+1,500.50|3,850.50||False", "8|3|||||False", "11|3|Exp.|จำนวน|รวม|คืนที่ได้รับมา|False", "11|3|28/02/27|-4|6|Tea|False",
                      "6|3|||||False", "3|3||Line0|||False", "3|3||Thank you|||False"}, Receipt(Data, True))
    End Sub

    <Fact>
    Public Sub ExpiryThatIsNotADatePrintsEmpty()
        Dim lines = Receipt("Insert Into TSC_RedeemCouponDetail Values (7, 1, 1, 'A', '2027/13/01', 1, 0), (7, 1, 2, 'B', 'soon', 1, 0);", False)
        ' Skip(4) passes the terminal line, the two card header lines and the column header; month
        ' 13 and "soon" both print an empty expiry.
        Assert.Equal({"11|3||-1|0|A|False", "11|3||-1|0|B|False"}, lines.Skip(4).Take(2))
    End Sub

    <Fact>
    Public Sub NoRowsPrintsHeaderZeroPurseAndSeparator()
        Dim header = {"3|3||---- ข้อมูลบัตร Smart Purse ----|||False", "3|3||หมายเลขบัตร |||False"}
        ' With every table empty the header still prints with a blank terminal and card, the purse
        ' shows 0.00 (+0.00 on void), and no issued-coupon section appears.
        Assert.Equal({"9|3|TID#   Trac#||||False"}.Concat(header).Concat({"11|3|Exp.|ครั้งนี้|คงเหลือ|จ่าย|False",
                      "4|3|Purse(บาท)|0.00|0.00||False", "6|3|||||False"}), Receipt("", False))
        Assert.Equal({"9|3|TID#   Trac#||||False"}.Concat(header).Concat({"11|3|Exp.|ครั้งนี้|คงเหลือ|คืน|False",
                      "4|3|Purse(บาท)|+0.00|0.00||False", "6|3|||||False"}), Receipt("", True))
    End Sub
End Class
