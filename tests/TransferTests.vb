''' <summary>
''' Runs one BARTranferTracer row through Save, Load, update, Delete and DeleteByParent, checking
''' the log entries it leaves under table 103. Between those steps it calls GetLastTransfer, which
''' reads the latest NgayThang across the whole table. The table is emptied first, so that result
''' depends only on the rows this test writes.
''' </summary>
Public Class TransferTests
    Inherits DatabaseTest

    <Fact>
    Public Sub SaveLoadUpdateDeleteAndTheLastTransfer()
        Scalar("DELETE FROM DATA_ARTranferTracer")
        Dim user As New ZENLETEC_SECURYTY05.BSNguoiDung
        user.ID = Scalar("INSERT INTO DMUC_CHNguoiDung (UserName) VALUES (@p0) RETURNING ID", "night audit")
        Dim transfer As New BARTranferTracer With {.DBWork = Connection, .Title = Caption, .Parent = Unique(),
            .NgayThang = #7/8/2025 11:00:00 PM#, .NguoiDung = user, .GhiChu = "to city ledger"}
        Assert.True(transfer.Save())
        Assert.NotEqual(0, transfer.ID)
        Assert.Equal("1", Actions(transfer.ID, 103))

        Dim loaded As New BARTranferTracer With {.DBWork = Connection, .Title = Caption, .ID = transfer.ID}
        Assert.True(loaded.Load())
        Assert.Equal(#7/8/2025 11:00:00 PM#, loaded.NgayThang)
        Assert.Equal("night audit", loaded.NguoiDung.UserName)
        Assert.Equal("to city ledger", loaded.GhiChu)
        Assert.Equal(transfer.TGTN, loaded.TGTN)

        loaded.GhiChu = "checked"
        Assert.True(loaded.Save())
        Assert.Equal("1,4", Actions(transfer.ID, 103))
        ' Load still succeeds on a null TGTN and falls back to the default date.
        Scalar("UPDATE DATA_ARTranferTracer SET TGTN = NULL WHERE ID = @p0", transfer.ID)
        Dim undated As New BARTranferTracer With {.DBWork = Connection, .Title = Caption, .ID = transfer.ID}
        Assert.True(undated.Load())
        Assert.Equal(#1/1/1900#, undated.TGTN)
        Assert.Equal("checked", undated.GhiChu)
        ' A second, earlier transfer under the same Parent, so GetLastTransfer must still pick the
        ' later one.
        Dim earlier As New BARTranferTracer With {.DBWork = Connection, .Parent = transfer.Parent, .NgayThang = #7/1/2025#}
        earlier.Save()

        Dim lastTransfer As Date = #1/1/2000#
        Assert.True(BARTranferTracer.GetLastTransfer(Connection, lastTransfer))
        Assert.Equal(#7/8/2025 11:00:00 PM#, lastTransfer)

        Assert.True(loaded.Delete())
        ' Delete removes only the loaded row, and the earlier transfer remains.
        Assert.Equal(1, Scalar("SELECT count(*)::int FROM DATA_ARTranferTracer WHERE Parent = @p0", transfer.Parent))
        Assert.True(New BARTranferTracer With {.DBWork = Connection, .Parent = transfer.Parent}.DeleteByParent())
        lastTransfer = #1/1/2000#
        ' On an empty table GetLastTransfer still returns True and leaves the passed date
        ' untouched.
        Assert.True(BARTranferTracer.GetLastTransfer(Connection, lastTransfer))
        Assert.Equal(#1/1/2000#, lastTransfer)
        Assert.Empty(Shown)
    End Sub
End Class
