''' <summary>The rules that need no database: keying, positions, display columns and amounts.</summary>
Public Class ListTests
    Inherits DialogTest
    ''' <summary>
    ''' ShowTypeCode maps each TypeCodeDetails value to one letter. Walking the enum in declaration
    ''' order yields F, P, C, T, A, and ADJ_PAYMENT holds Payment's letter.
    ''' </summary>
    <Fact>
    Public Sub ShowTypeCodeGivesEachTypesLetter()
        Dim line As New BARDetails
        Dim letters As New List(Of String)
        For Each type As BARDetails.TypeCodeDetails In [Enum].GetValues(GetType(BARDetails.TypeCodeDetails))
            line.TypeCode = type
            letters.Add(line.ShowTypeCode)
        Next
        Assert.Equal({"F", "P", "C", "T", "A"}, letters)
        Assert.Equal("P", BARDetails.ADJ_PAYMENT)
    End Sub

    <Fact>
    Public Sub ShowAmountActivityIsDebitLessCredit()
        ' ShowAmountActivity is Debit minus Credit, so it goes negative when only Credit is set: 0
        ' − 40 = −40.
        Assert.Equal(60.0, New BARDetails With {.Debit = 100, .Credit = 40}.ShowAmountActivity)
        Assert.Equal(-40.0, New BARDetails With {.Credit = 40}.ShowAmountActivity)
    End Sub

    <Fact>
    Public Sub CastCarriesTheAccountsBalanceAndNames()
        Dim account As New BARAcountName With {.ID = 9, .AccountName = "Delta", .Balance = 250.5, .Status = BARAcountName.TypeStatus.BlackList}
        account.AccountCurrentcy.Ten = "VND"
        account.AccountType.Ten = "Company"
        ' Cast copies Balance and Status. Currency and Type take the Ten of AccountCurrentcy and
        ' AccountType.
        Dim summary As BARAccountSumary = account.Cast()
        Assert.Equal(250.5, summary.Balance)
        Assert.Equal("VND", summary.Currency)
        Assert.Equal("Company", summary.Type)
        Assert.Equal(BARAcountName.TypeStatus.BlackList, summary.Status)
        Assert.Equal("Black List", account.StatusShow)
    End Sub

    <Fact>
    Public Sub CopyIsASeparateLineOrTransferWithIDZero()
        Dim line As New BARDetails With {.ID = 4, .Debit = 10}
        ' Copy keeps the field values but resets ID to 0 and gives the copy its own Count, the key
        ' that detail lists use.
        Dim lineCopy As BARDetails = line.Copy()
        Assert.Equal(4, line.ID)
        Assert.Equal(0, lineCopy.ID)
        Assert.Equal(10.0, lineCopy.Debit)
        Assert.NotEqual(line.Count, lineCopy.Count)
        Dim transfer As New BARTranferTracer With {.ID = 5, .GhiChu = "x"}
        Dim transferCopy As BARTranferTracer = transfer.Copy()
        Assert.Equal(5, transfer.ID)
        Assert.Equal(0, transferCopy.ID)
        Assert.Equal("x", transferCopy.GhiChu)
        Assert.NotEqual(transfer.Count, transferCopy.Count)
    End Sub

    <Fact>
    Public Sub CollectionsKeyByCountOrIDAndIndexByPosition()
        Dim first As New BARAcountName With {.ID = 30}
        Dim second As New BARAcountName With {.ID = 10}
        Dim accounts As New BARColAcountName
        ' Add with True keys each account by its ID, while an Integer index gives the position in
        ' insertion order.
        accounts.Add(second, True)
        accounts.Add(first, True)
        Assert.Same(second, accounts(0))
        ' CObj selects the keyed lookup; a plain 30 would be read as a position.
        Assert.Same(first, accounts(CObj(30)))
        Assert.Same(first, accounts.FindByID(30))
        accounts.Remove(second, True)
        Assert.Equal(1, accounts.Count)

        Dim lines As New BARColDetails
        Dim a As New BARDetails With {.Debit = 100, .Credit = 30}
        Dim b As New BARDetails With {.Debit = 50}
        lines.Add(b)
        lines.Add(a)
        Assert.Same(a, lines(0))
        ' A detail list is keyed by each line's own Count rather than its ID, so unsaved lines
        ' with ID 0 can sit side by side.
        Assert.Same(b, lines(CObj(b.Count)))
        ' (100 − 30) + 50 = 120.
        Assert.Equal(120.0, lines.TotalAmount)
        lines.Remove(a)
        Assert.Same(b, lines(0))
        ' After Remove the remaining line moves to position 0, and an index past the end returns
        ' Nothing.
        Assert.Null(lines(1))

        Dim summaries As New BARColAccountSumary
        Dim s1 As New BARAccountSumary With {.ID = 5}
        Dim s2 As New BARAccountSumary With {.ID = 6}
        summaries.Add(s1)
        summaries.Add(s2)
        ' Count grows with each new summary, so the later one holds the larger value.
        Assert.True(s2.Count > s1.Count)
        Assert.Same(s2, summaries(1))
        Assert.Same(s2, summaries.FindByID(6))
    End Sub

    <Fact>
    Public Sub DetailsShowToListViewFillsAsManyColumnsAsTheListHas()
        Dim line As New BARDetails With {.GuestName = "Mr Binh", .NgayThang = #6/1/2025 9:05:00 AM#, .Debit = 1234.5, .Invoice = "INV-7"}
        line.AccountName.AccountName = "Saigon Tours"
        Dim wide As New ListView
        For i As Integer = 1 To 8
            wide.Columns.Add("c" & i)
        Next
        ' This overload adds a new row tagged with the line and fills as many subitems as the
        ' ListView has columns.
        Assert.True(line.ShowToListView(wide))
        Dim row As ListViewItem = wide.Items(0)
        Assert.Same(line, row.Tag)
        Assert.Equal("Saigon Tours", row.Text)
        ' The time shows as hour:minute without zero padding, so 9:05 appears as 9:5.
        Assert.Equal("9:5", row.SubItems(4).Text)
        Assert.Equal(1234.5.ToString("###,###,###,###.00"), row.SubItems(5).Text)
        Assert.Equal("INV-7", row.SubItems(7).Text)

        Dim narrow As New ListView
        narrow.Columns.Add("name")
        narrow.Columns.Add("number")
        narrow.Columns.Add("guest")
        Dim existing As ListViewItem = narrow.Items.Add(New ListViewItem({"", "", ""}))
        ' Given an existing row, only its three columns are filled. Calling again after a change,
        ' here with 0 as the second argument, rewrites them in place.
        Assert.True(line.ShowToListView(existing))
        Assert.Equal("Mr Binh", existing.SubItems(2).Text)
        line.GuestName = "Ms Hoa"
        Assert.True(line.ShowToListView(existing, 0))
        Assert.Equal("Ms Hoa", existing.SubItems(2).Text)
        Assert.Empty(Shown)
    End Sub

    <Fact>
    Public Sub TransferShowToListViewFillsThreeColumns()
        Dim transfer As New BARTranferTracer With {.NgayThang = #7/8/2025#, .GhiChu = "moved to city ledger"}
        transfer.NguoiDung.UserName = "night audit"
        Dim list As New ListView
        list.Columns.Add("date")
        list.Columns.Add("user")
        list.Columns.Add("note")
        Assert.True(transfer.ShowToListView(list))
        ' The date column uses CStr, so its text follows the current culture.
        Assert.Equal(CStr(#7/8/2025#), list.Items(0).Text)
        Assert.Equal("night audit", list.Items(0).SubItems(1).Text)
        Assert.Equal("moved to city ledger", list.Items(0).SubItems(2).Text)
        Assert.Empty(Shown)
    End Sub

    <Fact>
    Public Sub FailedQueriesGiveTheirDefaults()
        Dim lastTransfer As Date = #1/2/2025#
        ' On a connection that was never opened, GetLastTransfer returns False and overwrites the
        ' caller's date with its default.
        Assert.False(BARTranferTracer.GetLastTransfer(New SqlConnection(), lastTransfer))
        Assert.Equal(#1/1/1900#, lastTransfer)
    End Sub
End Class
