''' <summary>
''' Checks that each BARColAccountSumary loader selects the right accounts and drives a progress
''' object. It works on two accounts built for this test: one whose ledger lines leave 70 owing, and
''' one left at −20. Load runs a loader against a fresh list on the test's connection and fails the
''' test if the loader returns False. IDs reduces the result to account IDs for comparison. The
''' number passed after each search value acts as a balance floor.
''' </summary>
Public Class SummaryTests
    Inherits DatabaseTest

    ''' <summary>Keeps the highest Value a loader drove it to, as a ProgressBar would show it.</summary>
    Private Class Progress
        Public Property Maximum As Integer
        Public Highest As Integer
        Private mValue As Integer
        Public Property Value As Integer
            Get
                Return mValue
            End Get
            Set(ByVal v As Integer)
                mValue = v
                ' The loader leaves Value at 0 when done, so Highest is what proves the bar
                ' advanced.
                Highest = Math.Max(Highest, v)
            End Set
        End Property
    End Class

    ''' <summary>
    ''' prg may be Nothing, as in most calls below, when no progress is to be reported.
    ''' </summary>
    Private Function Load(ByVal loader As Func(Of BARColAccountSumary, Object, Boolean), ByVal prg As Object) As BARColAccountSumary
        Dim list As New BARColAccountSumary With {.DBWork = Connection, .Title = Caption}
        Assert.True(loader(list, prg))
        Return list
    End Function

    Private Shared Function IDs(ByVal list As BARColAccountSumary) As Integer()
        Return list.Cast(Of BARAccountSumary).Select(Function(s) s.ID).ToArray()
    End Function

    <Fact>
    Public Sub EachLoaderMatchesItsAccountsAndAppliesTheBalanceFloor()
        ' u makes these names and numbers unique, so the searches match only this test's accounts.
        Dim u As Integer = Unique()
        Dim owing As BARAcountName = NewAccount("Hanoi Travel " & u)
        owing.Save()
        NewLine(owing, #5/1/2025#, 100, 0).Save()
        NewLine(owing, #5/3/2025#, 0, 30).Save()
        Dim inCredit As BARAcountName = NewAccount("Hue Travel " & u)
        inCredit.AccountType.ID = owing.AccountType.ID
        inCredit.Save()
        NewLine(inCredit, #5/2/2025#, 0, 20).Save()

        Dim prg As New Progress
        Dim byID As BARColAccountSumary = Load(Function(l, p) l.LoadByAccountID(owing.ID, p), prg)
        Assert.Equal(1, prg.Maximum)
        Assert.Equal(1, prg.Highest)
        Assert.Equal(0, prg.Value)
        Dim summary As BARAccountSumary = byID.FindByID(owing.ID)
        ' Balance comes from the ledger lines, 100 − 30 = 70, not from the 12.5 that NewAccount
        ' sets.
        Assert.Equal(70.0, summary.Balance)
        Assert.Equal("USD", summary.Currency)
        Assert.Equal("Agent", summary.Type)
        Assert.Equal("N-Hanoi Travel " & u, summary.AccountNumber)
        Assert.Equal(owing.AccountType.ID, summary.AccountType)
        Assert.Equal(5000.0, summary.CreditLimit)
        Assert.Equal("1 Le Loi", summary.Address)
        Assert.Equal("Ms Lan", summary.ContactPerson)

        Dim prgAll As New Progress
        Dim both As Integer() = {owing.ID, inCredit.ID}
        ' An exact name match ignores case. The name without u matches nothing, while the Like
        ' loaders take substrings.
        Assert.Equal({owing.ID}, IDs(Load(Function(l, p) l.LoadByAccountName("HANOI TRAVEL " & u, 0, p), Nothing)))
        Assert.Empty(IDs(Load(Function(l, p) l.LoadByAccountName("Hanoi Travel", 0, p), Nothing)))
        Assert.Equal({owing.ID}, IDs(Load(Function(l, p) l.LoadLikeAccountName("travel " & u, 0, p), Nothing)))
        ' With a floor of 0 the −20 account is dropped; with −100 both pass.
        Assert.Equal(both, IDs(Load(Function(l, p) l.LoadLikeAccountName("travel " & u, -100, p), Nothing)))
        ' The floor is inclusive: a balance of −20 passes a floor of −20.
        Assert.Equal({inCredit.ID}, IDs(Load(Function(l, p) l.LoadByAccountNumber("n-hue travel " & u, -20, p), Nothing)))
        Assert.Equal(both, IDs(Load(Function(l, p) l.LoadLikeAccountNumber(" Travel " & u, -20, p), Nothing)))
        Assert.Equal(both, IDs(Load(Function(l, p) l.LoadByAccountType(owing.AccountType.ID, -20, p), prgAll)))
        Assert.Equal(2, prgAll.Highest)
        Dim all As Integer() = IDs(Load(Function(l, p) l.LoadAll(p), Nothing))
        Assert.Contains(owing.ID, all)
        Assert.Contains(inCredit.ID, all)
        Dim floor As Integer() = IDs(Load(Function(l, p) l.LoadAll(50, p), Nothing))
        Assert.Contains(owing.ID, floor)
        Assert.DoesNotContain(inCredit.ID, floor)
        Assert.Empty(Shown)
    End Sub
End Class
