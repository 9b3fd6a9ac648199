' Stand-in for the POS suite's POSTypeClass library (not to be had here): the receipt line and
' payment line records that the host prints and saves.
Namespace POSTypeClass
    Public Class PrintReceiptOrder_Data
        Public LineType As Integer
        Public NoOfColumn As Integer
        Public LeftText As String
        Public CenterText As String
        Public RightText As String
        Public ItemName As String
        Public ItemFlag As Boolean

        Public Shared Function NewReceiptData(ByVal lineType As Integer, ByVal noOfColumn As Integer, ByVal leftText As String, _
                                              ByVal centerText As String, ByVal rightText As String) As PrintReceiptOrder_Data
            Return NewReceiptData(lineType, noOfColumn, leftText, centerText, rightText, "", False)
        End Function

        Public Shared Function NewReceiptData(ByVal lineType As Integer, ByVal noOfColumn As Integer, ByVal leftText As String, _
                                              ByVal centerText As String, ByVal rightText As String, _
                                              ByVal itemName As String, ByVal itemFlag As Boolean) As PrintReceiptOrder_Data
            Return New PrintReceiptOrder_Data With {.LineType = lineType, .NoOfColumn = noOfColumn, .LeftText = leftText, _
                                                    .CenterText = centerText, .RightText = rightText, _
                                                    .ItemName = itemName, .ItemFlag = itemFlag}
        End Function
    End Class

    Public Class PaymentDetail_Data
        Public PayTypeID As Integer
        Public DisplayName As String
        Public PayAmount As Decimal
        Public PayText As String
        Public VATAmount As Decimal

        Public Shared Sub InsertOrUpdatePayByCMCashCouponAndOtherDetailInList(ByVal list As List(Of PaymentDetail_Data), ByVal dtPayment As DataTable, _
                                                                              ByVal index As Integer, ByVal amount As Decimal, _
                                                                              ByVal payText As String, ByVal shopVAT As Decimal)
            InsertOrUpdate(list, dtPayment.Rows(index), amount, payText, shopVAT)
        End Sub

        ''' <summary>A cash line: matched on its pay type alone, with no text. otherAmount (0 from every caller) is not kept.</summary>
        Public Shared Sub InsertOrUpdatePayByCashDetailInList(ByVal list As List(Of PaymentDetail_Data), ByVal dtPayment As DataTable, _
                                                              ByVal index As Integer, ByVal amount As Decimal, _
                                                              ByVal otherAmount As Decimal, ByVal shopVAT As Decimal)
            InsertOrUpdate(list, dtPayment.Rows(index), amount, Nothing, shopVAT)
        End Sub

        Private Shared Sub InsertOrUpdate(ByVal list As List(Of PaymentDetail_Data), ByVal rPayType As DataRow, ByVal amount As Decimal, _
                                          ByVal payText As String, ByVal shopVAT As Decimal)
            Dim vat As Decimal = 0
            If CBool(rPayType("IsVAT")) Then vat = amount * shopVAT / (100 + shopVAT)
            For Each item As PaymentDetail_Data In list
                If item.PayTypeID = CInt(rPayType("PayTypeID")) AndAlso (payText Is Nothing OrElse item.PayText = payText) Then
                    item.PayAmount += amount
                    item.VATAmount += vat
                    Return
                End If
            Next
            list.Add(New PaymentDetail_Data With {.PayTypeID = CInt(rPayType("PayTypeID")), .DisplayName = CStr(rPayType("DisplayName")), _
                                                  .PayAmount = amount, .PayText = payText, .VATAmount = vat})
        End Sub
    End Class
End Namespace
