Imports System.Reflection
Imports Xunit

Public Class ValidationTests

    ''' <summary>
    ''' Calls the non-public instance method EncryptPassword by reflection on a new CSecurity, so
    ''' its encoding can be checked directly; the Object that Invoke returns is converted to String
    ''' on return.
    ''' </summary>
    Private Shared Function Encode(ByVal password As String) As String
        Return GetType(CSecurity).GetMethod("EncryptPassword", BindingFlags.NonPublic Or BindingFlags.Instance).
            Invoke(New CSecurity(), New Object() {password})
    End Function

    <Fact>
    Public Sub PasswordIsEncodedAsCharacterCodesPlusThree()
        ' Each character becomes its character code plus three, in decimal, joined: a, b and c are
        ' 97, 98 and 99, giving 100, 101 and 102; for "10" the codes 49 and 48 give 52 and 51.
        Assert.Equal("100101102", Encode("abc"))
        Assert.Equal("5251", Encode("10"))
        Assert.Equal("", Encode(""))
        ' Nothing encodes the same as the empty string.
        Assert.Equal("", Encode(Nothing))
    End Sub

    <Fact>
    Public Sub ZipFormatsByCountry()
        Assert.True(CAddressBook.ValidZIPCodeFormat("10001-1234", "US"))
        Assert.False(CAddressBook.ValidZIPCodeFormat("1000", "US"))
        ' The country text only has to start with the two-letter code, and Canada's pattern needs
        ' its space, as the next assertion shows.
        Assert.True(CAddressBook.ValidZIPCodeFormat("K1A 0B1", "CA CANADA"))
        Assert.False(CAddressBook.ValidZIPCodeFormat("K1A0B1", "CA"))
        Assert.True(CAddressBook.ValidZIPCodeFormat("D-10115", "DE"))
        Assert.True(CAddressBook.ValidZIPCodeFormat("anything", "GB"))
        Assert.Equal("ANA NAN", CAddressBook.GetCountryZIPCodeFormat("ca"))
        Assert.True(CAddressBook.ValidUSZIPCode("10001"))
        Assert.False(CAddressBook.ValidUSZIPCode("00412"))
        Assert.False(CAddressBook.ValidUSZIPCode("99"))
        ' Letters in a five-character value throw FormatException instead of returning False.
        Assert.Throws(Of FormatException)(Function() CAddressBook.ValidUSZIPCode("AB123"))
    End Sub

    <Fact>
    Public Sub StatesEmailsAndPhones()
        Assert.True(CAddressBook.ValidUSState(" ny "))
        Assert.False(CAddressBook.ValidUSState("XX"))
        Assert.True(CAddressBook.ValidCanadaState("PQ"))
        Assert.False(CAddressBook.ValidCanadaState("NY"))
        Assert.True(CAddressBook.ValidMexicoStates("ot"))
        Assert.True(CAddressBook.ValidPuertoRicoStates("pr"))
        Assert.True(CAddressBook.ValidEmailFormat("ship.desk@example.com"))
        Assert.False(CAddressBook.ValidEmailFormat("ship desk@example"))
        Assert.True(CAddressBook.ValidUSTelephoneFormat("555-123-4567"))
        Assert.False(CAddressBook.ValidUSTelephoneFormat("(555) 123-4567"))
    End Sub
End Class
