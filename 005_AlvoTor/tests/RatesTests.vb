Imports System.IO
Imports Xunit

Public Class RatesTests
    Inherits Scratch

    <Fact>
    Public Sub UspsFeesComeFromTheRateFiles()
        ' The fee readers are shared functions that take the rate directory directly; the Boolean
        ' passed to GetUSPSReturnReceiptFee selects between two fees, 2.85 for False and 1.5 for
        ' True.
        Assert.Equal(3.5D, CCarrier.GetUSPSCertifiedMailFee(RatesDir))
        Assert.Equal(2.85D, CCarrier.GetUSPSReturnReceiptFee(RatesDir, False))
        Assert.Equal(1.5D, CCarrier.GetUSPSReturnReceiptFee(RatesDir, True))
        Assert.Equal(5.1D, CCarrier.GetUSPSRestrictedDeliveryFee(RatesDir))
    End Sub

    <Fact>
    Public Sub UspsDomesticBaseRatesByClassZoneAndWeight()
        ' CDomestic reads its tables from the directory passed here, unlike CCarrier built through
        ' New() below.
        Dim usps As New MOSUSPSRates.CDomestic(RatesDir)
        ' Priority: 3 lb 2 oz is rated as 4 lb; First-Class parcel: 5.5 oz as 6 oz.
        Assert.Equal(11.05D, usps.GetBaseRate(2051, 3, 2D, "RATEUSER", 0, 0, 5, ""))
        Assert.Equal(2.56D, usps.GetBaseRate(2004, 0, 5.5D, "RATEUSER", 0, 0, 0, ""))
        ' A flat-rate class has one price in every zone.
        Assert.Equal(5.2D, usps.GetBaseRate(2054, 1, 0, "RATEUSER", 0, 0, 0, ""))
        ' Over the heaviest First-Class row there is no rate.
        Assert.Equal(0D, usps.GetBaseRate(2004, 0, 13.5D, "RATEUSER", 0, 0, 0, ""))
    End Sub

    Private Shared Function Carrier(ByVal country As String, ByVal lbs As Integer, ByVal ozs As Decimal) As CCarrier
        ' New() leaves the USPS rate directory empty, so the files are read from the working dir.
        For Each f As String In Directory.GetFiles(RatesDir)
            ' Overwriting with True matters because every test that calls this helper copies the
            ' same files into one shared working directory.
            File.Copy(f, Path.GetFileName(f), True)
        Next
        ' Only country and weight are set; GetRate supplies the rest of the lookup.
        Dim car As New CCarrier()
        car.ShipToCountry = country
        car.WeightLbs = lbs
        car.WeightOzs = ozs
        Return car
    End Function

    <Fact>
    Public Sub UspsInternationalRateThroughGetRate()
        ' For 2 lb 3 oz the base rate and total are both 44.6, so nothing is added on top for this
        ' class.
        Dim car As CCarrier = Carrier("PT PORTUGAL", 2, 3D)
        Assert.True(car.GetRate(True, CCarrier.Carrier.USPS, 2580))
        Assert.Equal(44.6D, car.BaseRate)
        Assert.Equal(44.6D, car.TotalCharge)

        ' The same object is rated again with only its weight and class changed, so the total of
        ' 27 must be recomputed from the current fields.
        car.WeightLbs = 0 : car.WeightOzs = 10D
        Assert.True(car.GetRate(True, CCarrier.Carrier.USPS, 2584))
        Assert.Equal(27D, car.TotalCharge)
    End Sub

    <Fact>
    Public Sub UspsInternationalOverweightIsRefused()
        ' 44 lb 0.5 oz is half an ounce over the 44 lb maximum, so GetRate returns False and fills
        ' Message.
        Dim car As CCarrier = Carrier("PT PORTUGAL", 44, 0.5D)
        Assert.False(car.GetRate(True, CCarrier.Carrier.USPS, 2580))
        Assert.Equal("Overweight, Max = 44 lbs.", car.Message)
        ' Exactly at the limit passes.
        car.WeightOzs = 0D
        Assert.True(car.GetRate(True, CCarrier.Carrier.USPS, 2580))
    End Sub

    <Fact>
    Public Sub UspsInternationalClassNotOfferedHasNoRate()
        Dim car As CCarrier = Carrier("PT PORTUGAL", 1, 0D)
        Assert.False(car.GetRate(True, CCarrier.Carrier.USPS, 2587))
        ' ReadIntlCntyFile loads the country table that MaximumWtLimit reads; the refused class
        ' reports 0 there, while 2600 gives -1.
        Dim intl As New MOSUSPSRates.CInternational(RatesDir)
        intl.ReadIntlCntyFile(258)
        Assert.Equal(0, intl.MaximumWtLimit(2587))
        Assert.Equal(-1, intl.MaximumWtLimit(2600))
    End Sub
End Class
