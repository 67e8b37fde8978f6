''' <summary>
''' What a screen of the hotel system does with this library: opens the AR database, keeps an
''' account for a front-office company, posts a charge and a payment to it, and shows its balance.
''' </summary>
Module Program
    Sub Main()
        Dim connection As New SqlConnection(ConfigurationManager.ConnectionStrings("AR").ConnectionString)
        connection.Open()

        Dim account As New BARAcountName
        account.DBWork = connection
        account.AccountName = "Example Travel"
        account.AccountNumber = "EX-001"
        account.ParentMe = Environment.TickCount And &HFFFFFF
        account.Save()

        Dim charge As New BARDetails
        charge.DBWork = connection
        charge.AccountName = account
        charge.NgayThang = Now
        charge.Description = "Room 301, 2 nights"
        charge.Debit = 150
        charge.Save()

        Dim payment As New BARDetails
        payment.DBWork = connection
        payment.AccountName = account
        payment.NgayThang = Now
        payment.TypeCode = BARDetails.TypeCodeDetails.Payment
        payment.Credit = 100
        payment.Save()

        Dim summaries As New BARColAccountSumary
        summaries.DBWork = connection
        summaries.LoadByAccountID(account.ID)
        Console.WriteLine(summaries(0).AccountName & ": " & summaries(0).Balance)
        Console.WriteLine("GetBalance: " & BARAcountName.GetBalance(connection, account.ParentMe))
        connection.Close()
    End Sub
End Module
