Imports MySql.Data.MySqlClient
Imports Xunit

' The tests share one database, so they run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Module Db
    Public ReadOnly DbUtil As New POSMySQL.POSControl.CDBUtil

    ''' <summary>Opens the test database with every table emptied, then runs the given SQL.</summary>
    Public Function OpenWith(ByVal sql As String) As MySqlConnection
        Dim conn As New MySqlConnection(If(Environment.GetEnvironmentVariable("POSPAYMENT_DB"), _
            "Server=127.0.0.1;Port=3306;Database=pospayment;Uid=pos;Pwd=pospass;SslMode=None;CharSet=utf8mb4"))
        conn.Open()
        Using cmd As New MySqlCommand("Delete From OrderTransactionFront; Delete From Session; Delete From PayType; Delete From TSC_PaymentTransaction; " & _
                   "Delete From TSC_VoidTransaction; Delete From TSC_RedeemCouponDetail; Delete From TSC_RedeemPointDetail; " & _
                   "Delete From TSC_IssueCouponDetail; Delete From TSC_IssuePointDetail; Delete From TSC_TransactionFooter; " & sql, conn)
            cmd.ExecuteNonQuery()
        End Using
        Return conn
    End Function

    ''' <summary>Each row of the query as its values joined by commas.</summary>
    Public Function Rows(ByVal conn As MySqlConnection, ByVal sql As String) As String()
        Return DbUtil.List(sql, conn).Rows.Cast(Of DataRow)().Select(Function(r) String.Join(",", r.ItemArray)).ToArray()
    End Function

    ''' <summary>Puts a card on the card terminal stand-in's reader, or none with an empty number.</summary>
    Public Sub HoldCard(ByVal cardNo As String)
        IO.File.WriteAllText(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SynTSC_Config.xml"), _
            "<SynTSC_Config><TerminalID>T01</TerminalID><Card><CardNo>" & cardNo & "</CardNo><Purse>120.00</Purse>" & _
            "<Coupon Name=""Coffee"" Qty=""3"" Baht=""50"" ExpireDate=""2027/01/31"" /><Point Qty=""100"" Baht=""1"" /></Card></SynTSC_Config>")
    End Sub
End Module
