''' <summary>
''' Runs BARDetails and BARColDetails against the database on the test's open connection. Each test
''' builds accounts and ledger lines with the base class's NewAccount and NewLine, saves them, then
''' reads the rows back both through the library and through Scalar. Saving the account first gives
''' its lines a stored account to resolve on Load. Actions checks the log entries that each Save and
''' Delete adds. Tests that expect success end by asserting Shown is empty, so any message box the
''' library raised counts as a failure.
''' </summary>
Public Class DetailsTests
    Inherits DatabaseTest

    ''' <summary>
    ''' Every list loader needs DBWork set, and Title becomes the caption of any error box, which is
    ''' what Shown records.
    ''' </summary>
    Private Function NewList() As BARColDetails
        Return New BARColDetails With {.DBWork = Connection, .Title = Caption}
    End Function

    <Fact>
    Public Sub SaveLoadUpdateAndDeleteALineWithItsActionLog()
        Dim account As BARAcountName = NewAccount("Phu Quoc Resort")
        account.Save()
        Dim line As BARDetails = NewLine(account, #6/1/2025 9:05:00 AM#, 250, 0)
        line.TypeCode = BARDetails.TypeCodeDetails.Payment
        line.Status = BARDetails.TypeStatus.Deactive
        line.Invoice = "INV-1"
        line.Store1 = 2.5
        Assert.True(line.Save())
        Assert.NotEqual(0, line.ID)
        ' The first Save leaves one log entry, 1, under table 102. The update below appends 4 and
        ' the delete appends 2, so the log reads in the order of the calls.
        Assert.Equal("1", Actions(line.ID, 102))

        ' This fresh object has only its ID set, so Load must fill every field from the row and
        ' resolve the account and user, here read back through NguoiDung2.
        Dim loaded As New BARDetails With {.DBWork = Connection, .Title = Caption, .ID = line.ID}
        Assert.True(loaded.Load())
        Assert.Equal("Phu Quoc Resort", loaded.AccountName.AccountName)
        Assert.Equal("cashier", loaded.NguoiDung2.UserName)
        Assert.Equal(#6/1/2025 9:05:00 AM#, loaded.NgayThang)
        Assert.Equal(250.0, loaded.Debit)
        Assert.Equal(BARDetails.TypeCodeDetails.Payment, loaded.TypeCode)
        Assert.Equal(BARDetails.TypeStatus.Deactive, loaded.Status)
        Assert.Equal("INV-1", loaded.Invoice)
        Assert.Equal(2.5, loaded.Store1)
        ' The test never sets TGTN2, so this checks that the value Save wrote is the one Load
        ' reads back.
        Assert.Equal(line.TGTN2, loaded.TGTN2)

        loaded.Credit = 50
        Assert.True(loaded.Save())
        Assert.Equal(50.0, Scalar("SELECT Credit FROM DATA_ARDetails WHERE ID = @p0", line.ID))
        Assert.Equal("1,4", Actions(line.ID, 102))

        ' Nulling the date columns checks that Load still succeeds and falls back to a fixed
        ' default instead of failing on DBNull.
        Scalar("UPDATE DATA_ARDetails SET NgayThang = NULL, TGTN = NULL, TGTN2 = NULL WHERE ID = @p0", line.ID)
        Dim undated As New BARDetails With {.DBWork = Connection, .Title = Caption, .ID = line.ID}
        Assert.True(undated.Load())
        Assert.Equal(#1/1/1900#, undated.NgayThang)
        Assert.Equal("INV-1", undated.Invoice)
        Assert.Equal("Phu Quoc Resort", undated.AccountName.AccountName)
        ' Delete goes through the earlier object, which carries the same ID, so the same row is
        ' removed.
        Assert.True(loaded.Delete())
        Assert.Equal(0, Scalar("SELECT count(*)::int FROM DATA_ARDetails WHERE ID = @p0", line.ID))
        Assert.Equal("1,4,2", Actions(line.ID, 102))
        Assert.Empty(Shown)
    End Sub

    <Fact>
    Public Sub ASaveToAnUnknownTableShowsTheErrorAndReturnsFalse()
        Dim account As BARAcountName = NewAccount("Nowhere")
        Dim line As BARDetails = NewLine(account, #6/1/2025#, 10, 0)
        ' An unknown table makes the statement fail. Save returns False and shows one box
        ' captioned with Title, and the connection stays open.
        line.TableName = "DATA_ARNoSuchTable"
        Assert.False(line.Save())
        Assert.Equal({Caption}, Shown)
        Assert.True(line.DBWork.State = ConnectionState.Open)
        ' A new connection that was never opened fails the same way and adds a second caption.
        line.DBWork = New SqlClient.SqlConnection()
        line.TableName = "DATA_ARDetails"
        Assert.False(line.Save())
        Assert.Equal({Caption, Caption}, Shown)
    End Sub

    <Fact>
    Public Sub ListsLoadByParentAccountAndDaysThenSaveAndDelete()
        Dim account As BARAcountName = NewAccount("Da Lat Holidays")
        account.Save()
        Dim parent As Integer = Unique()
        Dim first As BARDetails = NewLine(account, #3/1/2025 8:00:00 AM#, 100, 0)
        first.Parent = parent
        first.Save()
        Dim last As BARDetails = NewLine(account, #3/31/2025 11:30:00 PM#, 0, 30)
        last.Parent = parent
        last.Save()
        Dim april As BARDetails = NewLine(account, #4/1/2025#, 5, 0)
        april.Parent = Unique()
        april.Save()
        ' Nulling TGTN on the two parent lines checks that the loaders below still read such rows.
        Scalar("UPDATE DATA_ARDetails SET TGTN = NULL WHERE Parent = @p0", parent)

        Dim all As BARColDetails = NewList()
        Assert.True(all.LoadAll())
        ' FindAllChildrent searches the loaded list by Parent. The third line has its own Parent,
        ' so only two match.
        Assert.Equal(2, all.FindAllChildrent(parent).Count)

        Dim byParent As BARColDetails = NewList()
        Assert.True(byParent.LoadByParent(parent))
        ' TotalAmount sums Debit less Credit per line: (100 − 0) + (0 − 30) = 70.
        Assert.Equal(70.0, byParent.TotalAmount)
        Assert.Equal("Da Lat Holidays", byParent.FindByID(last.ID).AccountName.AccountName)

        Dim byAccount As BARColDetails = NewList()
        Assert.True(byAccount.LoadByAccountName(account.ID))
        ' All three lines belong to the account, whatever their Parent.
        Assert.Equal(3, byAccount.Count)

        Dim march As BARColDetails = NewList()
        ' The end day counts in full: the line at 11:30 PM on it is included, and the next month's
        ' line is not.
        Assert.True(march.LoadByNgayThang(account.ID, #3/1/2025#, #3/31/2025#))
        Assert.Equal(2, march.Count)
        Assert.NotNull(march.FindByID(last.ID))
        Dim allAccounts As BARColDetails = NewList()
        ' The overload without an account takes lines of every account. A one-day range keeps only
        ' this test's line on that day.
        Assert.True(allAccounts.LoadByNgayThang(#3/31/2025#, #3/31/2025#))
        Assert.NotNull(allAccounts.FindByID(last.ID))
        Assert.Null(allAccounts.FindByID(first.ID))

        For Each line As BARDetails In byParent
            line.Description = "checked"
        Next
        ' Save on the list writes each changed line, and the count query confirms both
        ' descriptions reached the table.
        Assert.True(byParent.Save())
        Assert.Equal(2, Scalar("SELECT count(*)::int FROM DATA_ARDetails WHERE Parent = @p0 AND Description = @p1", parent, "checked"))
        ' Delete removes the rows and also empties the list.
        Assert.True(byParent.Delete())
        Assert.Equal(0, byParent.Count)
        Assert.Equal(0, Scalar("SELECT count(*)::int FROM DATA_ARDetails WHERE Parent = @p0", parent))
        ' DeleteByParent needs only DBWork and Parent on a fresh object; no Title or ID is set.
        Assert.True(New BARDetails With {.DBWork = Connection, .Parent = april.Parent}.DeleteByParent())
        Assert.Equal(0, Scalar("SELECT count(*)::int FROM DATA_ARDetails WHERE Parent = @p0", april.Parent))
        Assert.Empty(Shown)
    End Sub

    <Fact>
    Public Sub ImportFromFOTakesTheDebitorsFoliosNotYetImported()
        Dim account As BARAcountName = NewAccount("Vung Tau Corp")
        account.Save()
        Dim folio As String = "INSERT INTO DATA_FOFolio (GuestName, InHouse, Debitor, NgayThang, Amount, Invoice) VALUES (@p0, 1, @p1, @p2, @p3, @p4) RETURNING ID"
        ' Folios join to the account through Debitor = ParentMe. The fourth folio's Debitor is a
        ' fresh Unique number, so it matches no account here.
        Dim may As Integer = Scalar(folio, "Mr An", account.ParentMe, #5/10/2025 10:00:00 PM#, 120.456, "F-1")
        Dim june As Integer = Scalar(folio, "Ms Chi", account.ParentMe, #6/10/2025#, 80, "F-2")
        Dim imported As Integer = Scalar(folio, "Mr Dung", account.ParentMe, #5/11/2025#, 60, "F-3")
        Scalar(folio, "Walk-in", Unique(), #5/10/2025#, 99, "F-4")
        ' A saved line carrying a FolioID marks that folio as imported, so ImportAllFromFO skips
        ' it.
        Dim done As BARDetails = NewLine(account, #5/11/2025#, 60, 0)
        done.FolioID = imported
        done.Save()

        Dim open As BARColDetails = NewList()
        Assert.True(open.ImportAllFromFO())
        Dim mine As List(Of BARDetails) = open.Cast(Of BARDetails).Where(Function(l) l.AccountName.ID = account.ID).ToList()
        Assert.Equal({may, june}, mine.Select(Function(l) l.FolioID).OrderBy(Function(id) id))
        Dim line As BARDetails = mine.First(Function(l) l.FolioID = may)
        Assert.Equal("Vung Tau Corp", line.AccountName.AccountName)
        Assert.Equal("Mr An", line.GuestName)
        Assert.Equal(account.ParentMe, line.Debitor)
        ' Debit is rounded to two places, so 120.456 becomes 120.46.
        Assert.Equal(120.46, line.Debit)
        Assert.Equal("F-1", line.Invoice)

        Dim closed As BARColDetails = NewList()
        ' With a day range only folios dated inside it count. The one at 10 PM on the last day is
        ' taken, and the later one is not.
        Assert.True(closed.ImportAllFromFO(#5/1/2025#, #5/10/2025#))
        Assert.Equal({may}, closed.Cast(Of BARDetails).Where(Function(l) l.AccountName.ID = account.ID).Select(Function(l) l.FolioID))
        Assert.Empty(Shown)
    End Sub
End Class
