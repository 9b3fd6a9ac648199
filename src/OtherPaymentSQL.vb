' Reads the sale, receipt-footer, payment, void, coupon and point records of one transaction from
' MySQL, plus the session count and pay-type rows the payment screen needs. Each query is built as
' SQL text and run through the shared dbUtil helper, which returns a DataTable. A transaction is
' always identified by its TransactionID together with the ComputerID that created it. The
' pay-type query first reads the PayType table's columns so that it also works on databases where
' some optional columns are missing.
Imports MySql.Data.MySqlClient
Imports POSMySQL.POSControl
Imports pRoMiSeUtil.pRoMiSeUtil

Friend Class OtherPaymentSQL
    ''' <summary>
    ''' Every instance method runs its SQL through this one helper's List call, passing the caller's
    ''' open connection.
    ''' </summary>
    Dim dbUtil As New CDBUtil
    ''' <summary>
    ''' Finds the transaction's sale date, then counts Session rows on that date. The count uses
    ''' currentComID, not transComID, so a transaction from computer 3 viewed on computer 5 counts
    ''' computer 5's sessions.
    ''' </summary>
    Public Function GetTotalSessionInDay(ByVal objCnn As MySqlConnection, ByVal transID As Integer, _
                                          ByVal transComID As Integer, ByVal currentComID As Integer) As Integer
        Dim dt As DataTable
        Dim SaleDate As Date
        Dim strSQL As String
        strSQL = "Select SaleDate From OrderTransactionFront Where TransactionID = " & transID & " AND ComputerID = " & transComID
        dt = dbUtil.List(strSQL, objCnn)

        ' When the transaction row is missing, sessions are counted for the current date instead.
        If dt.Rows.Count = 0 Then
            SaleDate = Now
        Else
            SaleDate = dt.Rows(0)("SaleDate")
        End If

        ' Count(*) with no GROUP BY always returns one row, so Rows(0) exists and gives 0 when no
        ' session matches.
        strSQL = "Select Count(*) as TotalSession From Session Where SessionDate = " & FormatDateForMySQL(SaleDate) & " AND ComputerID = " & currentComID
        dt = dbUtil.List(strSQL, objCnn)

        Return dt.Rows(0)("TotalSession")
    End Function

    Public Function GetTSCReceiptFooter(ByVal objCnn As MySqlConnection, ByVal transID As Integer, _
                                          ByVal transComID As Integer) As DataTable
        Dim strSQL As String

        ' Footer lines are returned in LineID order so they print in sequence.
        strSQL = " Select * From TSC_TransactionFooter " & _
                 " Where TransactionID = " & transID & " AND ComputerID = " & transComID & _
                 " Order by LineID "

        Return dbUtil.List(strSQL, objCnn)
    End Function

    ''' <summary>
    ''' Builds SELECT-list fragments for optional PayType columns. The returned string names a
    ''' column when it exists and otherwise a constant alias, so the result set always has the same
    ''' columns. strForPayGroup always gets the constant form. Each piece starts with a comma and
    ''' ends with a space so it can follow a fixed column list. The method is Shared, so it takes
    ''' the helper as a parameter.
    ''' </summary>
    Shared Private Function StringForGetPayTypeNewField(ByVal DBUtil As CDBUtil, ByVal objcnn As MySqlConnection, ByRef strForPayGroup As String) As String
        Dim PayTypeField As DataTable
        Dim strSQL As String
        Dim str As String = ""

        ' Reset first because strForPayGroup is ByRef and might already hold text.
        strForPayGroup = ""
        ' SHOW FIELDS returns one row per column, with the column name in "Field", which the
        ' Select calls below filter on.
        strSQL = "Show Fields From PayType "
        PayTypeField = DBUtil.List(strSQL, objcnn)

        Dim SelectField() As DataRow
        SelectField = PayTypeField.Select("Field = 'MinimumCanPayPrice'")
        ' Example: if PayType has MinimumCanPayPrice but not MaximumCanPayPrice, the return starts
        ' ", MinimumCanPayPrice , 0 as MaximumCanPayPrice ".
        If SelectField.Length = 0 Then
            str = str & ", 0 as MinimumCanPayPrice "
        Else
            str = str & ", MinimumCanPayPrice "
        End If
        strForPayGroup = strForPayGroup & ", 0 as MinimumCanPayPrice "

        SelectField = PayTypeField.Select("Field = 'MaximumCanPayPrice'")
        If SelectField.Length = 0 Then
            str = str & ", 0 as MaximumCanPayPrice "
        Else
            str = str & ", MaximumCanPayPrice "
        End If
        strForPayGroup = strForPayGroup & ", 0 as MaximumCanPayPrice "

        SelectField = PayTypeField.Select("Field = 'NoPrintReceiptCopy'")
        If SelectField.Length = 0 Then
            str = str & ", 0 as NoPrintReceiptCopy "
        Else
            str = str & ", NoPrintReceiptCopy "
        End If
        strForPayGroup = strForPayGroup & ", 0 as NoPrintReceiptCopy "

        SelectField = PayTypeField.Select("Field = 'IsVoidFromEDC'")
        If SelectField.Length = 0 Then
            str = str & ", 0 as IsVoidFromEDC "
        Else
            str = str & ", IsVoidFromEDC "
        End If
        strForPayGroup = strForPayGroup & ", 0 as IsVoidFromEDC "

        SelectField = PayTypeField.Select("Field = 'PayTypeProperty'")
        ' PayTypeProperty defaults to an empty string rather than 0, unlike the numeric flags
        ' above.
        If SelectField.Length = 0 Then
            str = str & ", '' as PayTypeProperty "
        Else
            str = str & ", PayTypeProperty "
        End If
        strForPayGroup = strForPayGroup & ", '' as PayTypeProperty "

        Return str
    End Function

    ''' <summary>
    ''' Returns pay-type rows for TypeID 1 and the three given IDs, with the optional columns filled
    ''' by StringForGetPayTypeNewField.
    ''' </summary>
    Public Function GetTSCAndCashPaymentDetail(ByVal objCnn As MySqlConnection, _
                                                ByVal tscPurseID As Integer, _
                                                ByVal tscCouponID As Integer, _
                                                ByVal tscPointID As Integer) As DataTable
        Dim strSQL As String
        Dim str As String
        Dim strForPayGroup As String
        Dim strNewField As String
        ' With IDs 10, 11 and 12 this gives "1, 10, 11, 12". Repeated IDs still match each PayType
        ' row once.
        str = "1, " & tscPurseID & ", " & tscCouponID & ", " & tscPointID
        strForPayGroup = ""
        strNewField = StringForGetPayTypeNewField(dbUtil, objCnn, strForPayGroup)
        ' The three columns aliased to 0 are constants, not read from the table. strNewField ends
        ' with a space, which keeps "From" separate from the last column.
        strSQL = "Select TypeID as PayTypeID, PayTypeCode, DisplayName, IsVAT, IsOtherReceipt, IsPrepaid, IsRequire, " & _
                 " IsOpenDrawer, NotCheckSamePaymentDetail, IsDisplayNameByOriginalPayType, PrepaidDiscountPercent, " & _
                 "0 as SaleDocumentTypeID, " & _
                 " 0 as VoidDocumentTypeID, PayTypeGroupID, " & _
                 " DefaultPayPrice, IsFixPrice, MaxNoPayInTransaction, PayTypeFunction, 0 as IsReachMaxNoPayment, " & _
                 " CanEditDeletePaymentInMultiple, PayTypeOrdering, ConvertPayTypeTo, EDCType " & _
                 strNewField & _
                 "From PayType Where TypeID IN (" & str & ") "
        Return dbUtil.List(strSQL, objCnn)
    End Function

    Public Function GetTSCPaymentTransaction(ByVal objCnn As MySqlConnection, ByVal transID As Integer, _
                                              ByVal transComID As Integer) As DataTable
        Dim strSQL As String
        ' No ORDER BY here, so the row order is not defined.
        strSQL = "Select * From TSC_PaymentTransaction Where TransactionID = " & transID & " AND ComputerID = " & transComID
        Return dbUtil.List(strSQL, objCnn)
    End Function

    Public Function GetTSCVoidTransaction(ByVal objCnn As MySqlConnection, ByVal transID As Integer, _
                                          ByVal transComID As Integer) As DataTable
        Dim strSQL As String
        ' Same key as the other TSC queries, read from TSC_VoidTransaction.
        strSQL = "Select * From TSC_VoidTransaction Where TransactionID = " & transID & " AND ComputerID = " & transComID
        Return dbUtil.List(strSQL, objCnn)
    End Function

    Public Function GetTSCIssueCoupon(ByVal objCnn As MySqlConnection, ByVal transID As Integer, _
                                      ByVal transComID As Integer) As DataTable
        Dim strSQL As String
        ' Issued coupons are ordered by IssueCouponID.
        strSQL = "Select * From TSC_IssueCouponDetail " & _
                 " Where TransactionID = " & transID & " AND ComputerID = " & transComID & _
                 " Order by IssueCouponID "
        Return dbUtil.List(strSQL, objCnn)
    End Function

    Public Function GetTSCIssuePoint(ByVal objCnn As MySqlConnection, ByVal transID As Integer, _
                                      ByVal transComID As Integer) As DataTable
        Dim strSQL As String
        ' Issued points are ordered by IssuePointID.
        strSQL = "Select * From TSC_IssuePointDetail " & _
                 " Where TransactionID = " & transID & " AND ComputerID = " & transComID & _
                 " Order by IssuePointID "
        Return dbUtil.List(strSQL, objCnn)
    End Function

    Public Function GetTSCRedeemCoupon(ByVal objCnn As MySqlConnection, ByVal transID As Integer, _
                                       ByVal transComID As Integer) As DataTable
        Dim strSQL As String
        ' Redeemed coupons are ordered by RedeemCouponID.
        strSQL = "Select * From TSC_RedeemCouponDetail " & _
                 " Where TransactionID = " & transID & " AND ComputerID = " & transComID & _
                 " Order by RedeemCouponID "
        Return dbUtil.List(strSQL, objCnn)
    End Function

    Public Function GetTSCRedeemPoint(ByVal objCnn As MySqlConnection, ByVal transID As Integer, _
                                      ByVal transComID As Integer) As DataTable
        Dim strSQL As String
        ' Redeemed points are ordered by RedeemPointID.
        strSQL = "Select * From TSC_RedeemPointDetail " & _
                 " Where TransactionID = " & transID & " AND ComputerID = " & transComID & _
                 " Order by RedeemPointID "
        Return dbUtil.List(strSQL, objCnn)
    End Function
End Class
