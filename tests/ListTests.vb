Public Class ListTests
    <Fact>
    Public Sub ShowTypeCodeGivesEachTypesLetter()
        Dim d As New BARDetails
        d.TypeCode = BARDetails.TypeCodeDetails.Transfer
        Assert.Equal("T", d.ShowTypeCode)
        d.TypeCode = BARDetails.TypeCodeDetails.Payment
        Assert.Equal("P", d.ShowTypeCode)
    End Sub
End Class
