Imports Xunit

''' <summary>
''' Runs the three address validation classes in-process, with no remoting channel, so each call
''' reaches the class directly.
''' </summary>
Public Class EngineTests

    ''' <summary>
    ''' Sets all six input properties on the object it is given and returns that same object, so one
    ''' instance can be refilled between Validate calls; any field not passed keeps nothing from the
    ''' last call because all six are written.
    ''' </summary>
    Private Shared Function Address(ByVal satori As SatoriAV, ByVal company As String, ByVal line1 As String, ByVal line2 As String,
                                    ByVal city As String, ByVal state As String, ByVal zip As String) As SatoriAV
        satori.CompanyName = company : satori.Address1 = line1 : satori.Address2 = line2
        satori.City = city : satori.State = state : satori.ZipCode = zip
        Return satori
    End Function

    <Fact>
    Public Sub SatoriThroughCreateObjectInitializesChecksExpiryAndValidates()
        Dim satori As New SatoriAV
        satori.Initialize()
        Assert.False(satori.IsSatoriExpired())
        ' The test fails whenever ExpirationDays falls outside 1 to 105 inclusive, even if
        ' IsSatoriExpired is False.
        Assert.InRange(satori.ExpirationDays, 1L, 105L)

        satori.EnableDPV = True
        satori.EnableRDI = True
        ' The input is mixed case with spelled-out words; the expected output is uppercased and
        ' abbreviated (West to W, Avenue to AVE, suite to STE), and the ZIP gains a four-digit
        ' extension.
        Address(satori, "Acme Supply", "1200 West Oak Avenue", "suite 300", "Dayton", "oh", "45402")
        Assert.True(satori.Validate())
        Assert.Equal("ACME SUPPLY", satori.CompanyName)
        Assert.Equal("1200 W OAK AVE", satori.Address1)
        Assert.Equal("STE 300", satori.Address2)
        Assert.Equal("DAYTON", satori.City)
        Assert.Equal("OH", satori.State)
        Assert.Matches("^45402-\d{4}$", satori.ZipCode)
        ' Code 64 comes back together with Validate returning True, so it marks a corrected
        ' address rather than a rejected one.
        Assert.Equal("64", satori.ErrorCodes)
        Assert.Equal("Suffix and directional changed", satori.ErrorCodeMessage)
        Assert.Equal("Y", satori.DPVCodes)
        Assert.Equal("AABB", satori.DPVFootnotes)
        Assert.False(satori.ResidentialFlag)
        Assert.Equal("", satori.ServerError)
    End Sub

    <Fact>
    Public Sub SatoriRejectsCodes100To499AndKeepsTheAddressAsEntered()
        Dim satori As New SatoriAV
        satori.Initialize()
        Address(satori, "", "", "", "Dayton", "OH", "45402")
        Assert.False(satori.Validate())
        Assert.Equal("313", satori.ErrorCodes)
        Assert.Equal("Address lines blank", satori.ErrorCodeMessage)

        ' A four-digit ZIP with no city or state yields 215, and the rejected input is left
        ' exactly as typed, not uppercased.
        Address(satori, "", "9 Elm Street", "", "", "", "4540")
        Assert.False(satori.Validate())
        Assert.Equal("215", satori.ErrorCodes)
        Assert.Equal("9 Elm Street", satori.Address1)
        Assert.Equal("4540", satori.ZipCode)
    End Sub

    <Fact>
    Public Sub SatoriFailuresThrow()
        Dim satori As New SatoriAV
        ' Both calls throw ApplicationException when Initialize has not run first.
        Assert.Throws(Of ApplicationException)(Function() satori.Validate())
        Assert.Throws(Of ApplicationException)(Function() satori.IsSatoriExpired())

        satori.Initialize()
        Address(satori, Nothing, "9 Elm Street", "", "Dayton", "OH", "45402")
        ' A Nothing company name makes Validate throw NullReferenceException, and ServerError is
        ' already filled when the exception escapes.
        Assert.Throws(Of NullReferenceException)(Function() satori.Validate())
        Assert.NotEmpty(satori.ServerError)
    End Sub

    <Fact>
    Public Sub AccumailAndStreetRiteReportFailuresInServerError()
        Dim accumail As New Accumail
        ' Unlike SatoriAV, these two report a failure by returning False with ServerError set
        ' instead of throwing; here no address has been given.
        Assert.False(accumail.Validate())
        Assert.NotEmpty(accumail.ServerError)
        Dim streetRite As New StreetRite
        Assert.False(streetRite.Validate())
        Assert.NotEmpty(streetRite.ServerError)
    End Sub

End Class
