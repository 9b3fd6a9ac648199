' Stand-in for the Thai Smart Card terminal's library (a device, not to be had here). The card
' held to the reader is read from SynTSC_Config.xml in the running program's folder; an empty
' card number means no card on the reader.
Imports MySql.Data.MySqlClient

Namespace SynTSC_PaymentModule
    Public Class TSC_RedeemCoupon
        Public szCouponName As String
        Public szExpireDate As String
        Public iQty As Integer
        Public fBahtEach As Decimal
    End Class

    Public Class TSC_PaymentTransaction
        Public fPayPurse As Decimal
        Public fTotalBahtPayCoupon As Decimal
        Public fTotalBahtPayPoint As Decimal
        Public fExtraBahtPayCash As Decimal
        Public szSVC_CardNo As String
        Public xRedeemCouponDetail As New List(Of TSC_RedeemCoupon)
    End Class

    Public Module ClassLib
        Friend TerminalID As String
        Friend CardNo As String
        Friend Purse As Decimal
        Friend Coupons As List(Of TSC_RedeemCoupon)
        Friend PointQty As Integer
        Friend PointBahtEach As Decimal

        Public Sub LoadConfigXml()
            Dim doc As XDocument = XDocument.Load(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SynTSC_Config.xml"))
            Dim card As XElement = doc.Root.<Card>.Single()
            TerminalID = doc.Root.<TerminalID>.Value
            CardNo = card.<CardNo>.Value
            Purse = Dec(card.<Purse>.Value)
            Coupons = New List(Of TSC_RedeemCoupon)
            For Each c As XElement In card.<Coupon>
                Coupons.Add(New TSC_RedeemCoupon With {.szCouponName = c.@Name, .iQty = CInt(c.@Qty), _
                                                       .fBahtEach = Dec(c.@Baht), .szExpireDate = c.@ExpireDate})
            Next
            PointQty = CInt(Dec(card.<Point>.@Qty))
            PointBahtEach = Dec(card.<Point>.@Baht)
        End Sub

        Private Function Dec(ByVal text As String) As Decimal
            If String.IsNullOrEmpty(text) Then Return 0
            Return Decimal.Parse(text, Globalization.CultureInfo.InvariantCulture)
        End Function
    End Module

    Public Class SynTSC_PaymentLib
        Private conn As MySqlConnection
        Private comID, transID, totalSession As Integer

        Public Sub New(ByVal owner As Object, ByVal conn As MySqlConnection, ByVal dbUtil As POSMySQL.POSControl.CDBUtil, _
                       ByVal comID As Integer, ByVal transID As Integer, ByVal totalSession As Integer, ByVal staffID As Integer)
            Me.conn = conn
            Me.comID = comID
            Me.transID = transID
            Me.totalSession = totalSession
        End Sub

        ''' <summary>
        ''' Pays total with whole coupons that fit, then whole points that fit, then the purse up to its
        ''' balance; the rest is left to cash. paidByCard is all but that cash.
        ''' </summary>
        Public Function SynTSC_PaymentCommand(ByVal total As Decimal, ByVal isPay As Boolean, ByRef result As TSC_PaymentTransaction, _
                                              ByRef paidByCard As Decimal, ByRef errMessage As String()) As Boolean
            If String.IsNullOrEmpty(CardNo) Then
                errMessage = New String() {"No card on the reader"}
                Return False
            End If
            result = New TSC_PaymentTransaction With {.szSVC_CardNo = CardNo}
            Dim left As Decimal = total
            For Each coupon As TSC_RedeemCoupon In Coupons
                Dim used As Integer = If(coupon.fBahtEach > 0, CInt(Math.Min(coupon.iQty, Math.Floor(left / coupon.fBahtEach))), 0)
                If used > 0 Then
                    left -= used * coupon.fBahtEach
                    result.fTotalBahtPayCoupon += used * coupon.fBahtEach
                    result.xRedeemCouponDetail.Add(coupon)
                    Execute("Insert Into TSC_RedeemCouponDetail (TransactionID, ComputerID, RedeemCouponID, CouponName, ExpireDate, RedeemQtyCoupon, NewQtyCoupon) " & _
                            "Values (@transID, @comID, @p0, @p1, @p2, @p3, @p4)", result.xRedeemCouponDetail.Count, coupon.szCouponName, _
                            coupon.szExpireDate, used, coupon.iQty - used)
                End If
            Next
            Dim points As Integer = If(PointBahtEach > 0, CInt(Math.Min(PointQty, Math.Floor(left / PointBahtEach))), 0)
            If points > 0 Then
                left -= points * PointBahtEach
                result.fTotalBahtPayPoint = points * PointBahtEach
                Execute("Insert Into TSC_RedeemPointDetail (TransactionID, ComputerID, RedeemPointID, RedeemQtyPoint, NewQtyPoint) " & _
                        "Values (@transID, @comID, 1, @p0, @p1)", points, PointQty - points)
            End If
            result.fPayPurse = Math.Min(Purse, left)
            result.fExtraBahtPayCash = left - result.fPayPurse
            paidByCard = total - result.fExtraBahtPayCash
            Execute("Insert Into TSC_PaymentTransaction (TransactionID, ComputerID, TerminalID, TSC_TransactionNo, SVC_CardNo, PayPurse, NewPurse) " & _
                    "Values (@transID, @comID, @p0, @p1, @p2, @p3, @p4)", TerminalID, totalSession & "-" & transID, CardNo, _
                    result.fPayPurse, Purse - result.fPayPurse)
            Return True
        End Function

        ''' <summary>Voids the card payment of this transaction; False when it has none.</summary>
        Public Function SynTSC_VoidPaymentCommand(ByVal receiptNo As String) As Boolean
            Dim payment As New DataTable
            Using cmd As New MySqlCommand("Select SVC_CardNo From TSC_PaymentTransaction Where TransactionID = @transID AND ComputerID = @comID", conn)
                cmd.Parameters.AddWithValue("@transID", transID)
                cmd.Parameters.AddWithValue("@comID", comID)
                payment.Load(cmd.ExecuteReader())
            End Using
            If payment.Rows.Count = 0 Then Return False
            Execute("Insert Into TSC_VoidTransaction (TransactionID, ComputerID, TerminalID, TSC_TransactionNo, SVC_CardNo, ReceiptNo) " & _
                    "Values (@transID, @comID, @p0, @p1, @p2, @p3)", TerminalID, totalSession & "-" & transID, payment.Rows(0)("SVC_CardNo"), receiptNo)
            Return True
        End Function

        Private Sub Execute(ByVal strSQL As String, ByVal ParamArray values As Object())
            Using cmd As New MySqlCommand(strSQL, conn)
                cmd.Parameters.AddWithValue("@transID", transID)
                cmd.Parameters.AddWithValue("@comID", comID)
                For i As Integer = 0 To values.Length - 1
                    cmd.Parameters.AddWithValue("@p" & i, values(i))
                Next
                cmd.ExecuteNonQuery()
            End Using
        End Sub
    End Class
End Namespace
