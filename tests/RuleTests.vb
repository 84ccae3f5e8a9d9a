' Rule tests for the helpers that the jobs rest on: the checksum and the message formatter.
Public Class RuleTests

    <Fact>
    Public Sub GenCrc32GivesTheStandardChecksum()
        Assert.Equal(&HCBF43926, CQMSPInt.CRC.GenCrc32("123456789"))
        Assert.Equal(0, CQMSPInt.CRC.GenCrc32(""))
        ' The table is built on every call, so a second checksum is not disturbed by the first.
        Assert.Equal(CQMSPInt.CRC.GenCrc32("abc"), CQMSPInt.CRC.GenCrc32("abc"))
        Assert.NotEqual(CQMSPInt.CRC.GenCrc32("abc"), CQMSPInt.CRC.GenCrc32("abd"))
    End Sub

    <Fact>
    Public Sub FormatStringFillsPlaceholdersInOrder()
        Dim inserts() As Object = {"3", "5"}
        Assert.Equal("Saved 3 of 5", CQMSPInt.I18N.FormatString("Saved %1 of %2", inserts, 2))
        Assert.Equal("5 then 3", CQMSPInt.I18N.FormatString("%2 then %1", inserts, 2))
        ' A placeholder past the inserts given, or %0, adds nothing.
        Assert.Equal("a  b ", CQMSPInt.I18N.FormatString("a %3 b %0", inserts, 2))
        ' A number of two digits is one placeholder, and a field between exclamation marks is skipped.
        Dim ten() As Object = {"a", "b", "c", "d", "e", "f", "g", "h", "i", "j"}
        Assert.Equal("j and a end", CQMSPInt.I18N.FormatString("%10 and %1!s! end", ten, 10))
    End Sub

    <Fact>
    Public Sub FormatStringKeepsPercentsAndBreaksLines()
        Dim inserts() As Object = {}
        Assert.Equal("100%", CQMSPInt.I18N.FormatString("100%%", inserts, 0))
        Assert.Equal("one" & vbCrLf & "two", CQMSPInt.I18N.FormatString("one%ntwo", inserts, 0))
    End Sub
End Class
