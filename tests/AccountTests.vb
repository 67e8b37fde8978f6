''' <summary>
''' Tests BARAcountName and BARColAcountName against a live database through DatabaseTest's
''' Connection. Each test builds rows with NewAccount or NewLine, then checks them through the class
''' under test and again with raw SQL through Scalar. Unique supplies Parent or ParentMe values that
''' no other row uses. Most tests end by asserting that Shown is empty, meaning no error was shown
''' along the way. The closed-connection test expects exactly one entry, carrying the Caption that
''' was set as Title.
''' </summary>
Public Class AccountTests
    Inherits DatabaseTest

    <Fact>
    Public Sub SaveLoadUpdateAndDeleteAnAccountWithItsActionLog()
        Dim account As BARAcountName = NewAccount("Saigon Tours")
        account.Status = BARAcountName.TypeStatus.CashierList
        Assert.True(account.Save())
        Assert.NotEqual(0, account.ID)
        Assert.True(account.TGTN > #1/1/2020#)
        ' Each save or delete appends one action code for the row. The list grows from "117" after
        ' the insert to "117,118" after the update and "117,118,119" after the delete.
        Assert.Equal("117", Actions(account.ID, 101))

        Dim loaded As New BARAcountName With {.DBWork = Connection, .Title = Caption, .ID = account.ID}
        Assert.True(loaded.Load())
        Assert.Equal("Saigon Tours", loaded.AccountName)
        Assert.Equal("N-Saigon Tours", loaded.AccountNumber)
        Assert.Equal(account.ParentMe, loaded.ParentMe)
        Assert.Equal("Agent", loaded.AccountType.Ten)
        Assert.Equal("USD", loaded.AccountCurrentcy.Ten)
        Assert.Equal("cashier", loaded.NguoiDung.UserName)
        Assert.Equal("cashier", loaded.NguoiDung2.UserName)
        Assert.Equal(5000.0, loaded.CreditLimit)
        Assert.True(loaded.IncludeBactch)
        Assert.Equal(#3/4/2025 10:30:00 AM#, loaded.LastRemiderSent)
        Assert.Equal(account.TGTN2, loaded.TGTN2)
        Assert.Equal(BARAcountName.TypeStatus.CashierList, loaded.Status)
        Assert.Equal("Cashier List", loaded.StatusShow)
        Assert.Equal(1.25, loaded.Store)
        Assert.Equal(7, loaded.Store3)
        Assert.Equal("V1", loaded.VIPCode)
        Assert.Equal("ar@example.com", loaded.Email)
        Assert.Equal(12.5, loaded.Balance)

        loaded.Contact = "Mr Minh"
        Assert.True(loaded.Save())
        Dim again As New BARAcountName With {.DBWork = Connection, .ID = account.ID}
        again.Load()
        Assert.Equal("Mr Minh", again.Contact)
        Assert.Equal(account.TGTN2, again.TGTN2)
        Assert.Equal("117,118", Actions(account.ID, 101))

        ' Nulling the three date columns checks that Load reads a NULL date as 1/1/1900 rather
        ' than failing. It also checks that Email, read after them, still loads.
        Scalar("UPDATE DATA_ARAcountName SET LastRemiderSent = NULL, TGTN = NULL, TGTN2 = NULL WHERE ID = @p0", account.ID)
        Dim undated As New BARAcountName With {.DBWork = Connection, .Title = Caption, .ID = account.ID}
        Assert.True(undated.Load())
        Assert.Equal(#1/1/1900#, undated.LastRemiderSent)
        Assert.Equal(#1/1/1900#, undated.TGTN2)
        Assert.Equal("ar@example.com", undated.Email)
        ' The delete goes through an instance loaded before the columns were nulled, so Delete
        ' works by ID alone.
        Assert.True(again.Delete())
        Assert.Equal(0, Scalar("SELECT count(*)::int FROM DATA_ARAcountName WHERE ID = @p0", account.ID))
        Assert.Equal("117,118,119", Actions(account.ID, 101))
        Assert.Empty(Shown)
    End Sub

    <Fact>
    Public Sub CopySavesASecondRowAndDeleteByParentRemovesBoth()
        Dim parent As Integer = Unique()
        Dim account As BARAcountName = NewAccount("Mekong Travel", parent)
        account.Save()
        Dim originalID As Integer = account.ID

        ' The copy is saved as its own row. It gets a new ID and instance Count, the original
        ' keeps its ID, and two rows now share Parent and name.
        Dim copy As BARAcountName = account.Copy(False, True)
        Assert.NotSame(account, copy)
        Assert.Equal(originalID, account.ID)
        Assert.NotEqual(account.Count, copy.Count)
        Assert.NotEqual(0, copy.ID)
        Assert.NotEqual(originalID, copy.ID)
        Assert.Equal(2, Scalar("SELECT count(*)::int FROM DATA_ARAcountName WHERE Parent = @p0 AND AccountName = @p1", parent, "Mekong Travel"))

        ' A fresh instance with only DBWork and Parent set is enough for DeleteByParent to remove
        ' every row with that Parent.
        Assert.True(New BARAcountName With {.DBWork = Connection, .Parent = parent}.DeleteByParent())
        Assert.Equal(0, Scalar("SELECT count(*)::int FROM DATA_ARAcountName WHERE Parent = @p0", parent))
        Assert.Empty(Shown)
    End Sub

    <Fact>
    Public Sub ListLoadsAllAndByParentThenSavesAndDeletesAtItsDefaults()
        Dim parent As Integer = Unique()
        NewAccount("Hue Heritage", parent).Save()
        NewAccount("Hoi An Trips", parent).Save()
        ' With TGTN nulled on both rows, LoadAll must accept NULL there just as a single Load
        ' does.
        Scalar("UPDATE DATA_ARAcountName SET TGTN = NULL WHERE Parent = @p0", parent)
        Dim all As New BARColAcountName With {.DBWork = Connection, .Title = Caption}
        Assert.True(all.LoadAll())
        Assert.Equal(2, all.FindAllChildrent(parent).Count)

        Dim byParent As New BARColAcountName With {.DBWork = Connection, .Title = Caption}
        Assert.True(byParent.LoadByParent(parent))
        Dim combo As New ComboBox
        Assert.True(byParent.ShowToComboBox(combo))
        Assert.Equal(2, combo.Items.Count)
        For Each account As BARAcountName In byParent
            Assert.Equal("USD", account.AccountCurrentcy.Ten)
            account.Contact = "checked"
        Next
        Assert.True(byParent.Save())
        Assert.Equal(2, Scalar("SELECT count(*)::int FROM DATA_ARAcountName WHERE Parent = @p0 AND Contact = @p1", parent, "checked"))
        ' The list's Delete removes the rows and also empties the collection itself.
        Assert.True(byParent.Delete())
        Assert.Equal(0, byParent.Count)
        Assert.Equal(0, Scalar("SELECT count(*)::int FROM DATA_ARAcountName WHERE Parent = @p0", parent))
        Assert.Empty(Shown)
    End Sub

    <Fact>
    Public Sub FrontOfficeChecksByParentMe()
        Dim account As BARAcountName = NewAccount("Blue Sky Agent")
        account.Status = BARAcountName.TypeStatus.BlackList
        account.Save()
        NewLine(account, #5/1/2025#, 100, 0).Save()
        NewLine(account, #5/2/2025#, 0, 40).Save()
        Dim nobody As Integer = Unique()

        Assert.Equal(1, BARAcountName.CheckExistsByParentMe(Connection, account.ParentMe))
        Assert.Equal(0, BARAcountName.CheckExistsByParentMe(Connection, nobody))
        Assert.Equal(BARAcountName.TypeStatus.BlackList, BARAcountName.CheckStatus(Connection, account.ParentMe))
        Assert.Equal(BARAcountName.TypeStatus.Normal, BARAcountName.CheckStatus(Connection, nobody))
        ' The two lines of 100 and 40 net to 60 for the account's ParentMe.
        Assert.Equal(60.0, BARAcountName.GetBalance(Connection, account.ParentMe))
        Assert.Equal(0.0, BARAcountName.GetBalance(Connection, nobody))
        ' A connection that was never opened makes GetBalance give 0, the same as an unknown
        ' ParentMe, while CheckExistsByParentMe gives -1. Only the existence check tells a failure
        ' apart from absence.
        Assert.Equal(0.0, BARAcountName.GetBalance(New SqlConnection(), account.ParentMe))
        Assert.Equal(-1, BARAcountName.CheckExistsByParentMe(New SqlConnection(), account.ParentMe))
        Assert.Empty(Shown)
    End Sub

    <Fact>
    Public Sub ALoadOnAClosedConnectionShowsTheErrorAndReturnsFalse()
        ' The connection is never opened, so Load fails, returns False and shows one message under
        ' this Title.
        Dim account As New BARAcountName With {.DBWork = New SqlConnection(), .Title = Caption, .ID = 1}
        Assert.False(account.Load())
        Assert.Equal({Caption}, Shown)
    End Sub
End Class
