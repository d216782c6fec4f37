Imports System.IO
Imports Xunit

''' <summary>Rates between two ZIP codes and the best-way calendar, read from the rate tables of database/.</summary>
Public Class RatingDatabaseTests
    Inherits DatabaseTest

    ''' <summary>
    ''' Both files are resolved from the test output directory; RatesDir ends with a separator so it
    ''' is passed in directory-prefix form.
    ''' </summary>
    Private Shared ReadOnly BestWayFile As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Web_BestWay_Misc_T.xml")
    Private Shared ReadOnly RatesDir As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "USPSXMLRates") & Path.DirectorySeparatorChar

    ''' <summary>
    ''' UseShipperSession runs after the base constructor, so every test in the class rates under
    ''' the same shipper's tables.
    ''' </summary>
    Public Sub New(ByVal db As SqlServerFixture)
        MyBase.New(db)
        ' the rate tables are chosen by the shipper of the session that Login sets
        UseShipperSession()
    End Sub

    Private Function Carrier(ByVal toZip As String, ByVal residential As Boolean) As CCarrier
        ' The destination ZIP goes both to the constructor and to ShipToZipCode.
        Dim car As New CCarrier(Db.IniFile, BestWayFile, RatesDir, False, toZip)
        car.ShipFromZipCode = "43215"
        car.ShipToZipCode = toZip
        car.ShipToCountry = "US"
        car.WeightLbs = 3
        car.WeightOzs = 2D
        car.ResidentialFlag = residential
        Return car
    End Function

    <Fact>
    Public Sub RatesUspsUpsAndFedExClassesBetweenTwoZips()
        Dim car = Carrier("90210", False)
        ' USPS from the rate files by zone 8; no fuel, no area surcharge
        Assert.True(car.GetRate(False, CCarrier.Carrier.USPS, 2051))
        ' Comparing two-element arrays checks base and total in one assertion; equal values mean
        ' nothing is added for this class.
        Assert.Equal({13.15D, 13.15D}, {car.BaseRate, car.TotalCharge})
        ' UPS and FedEx book rates for 4 lb, plus the delivery area surcharge, then fuel on both
        Assert.True(car.GetRate(False, CCarrier.Carrier.UPS, 0))
        ' Here the total exceeds the base by 2.99875, the surcharge and percentage described
        ' above.
        Assert.Equal({15.2D, 18.19875D}, {car.BaseRate, car.TotalCharge})
        Assert.True(car.GetRate(False, CCarrier.Carrier.FedEx, 1000))
        Assert.Equal({14.85D, 17.861D}, {car.BaseRate, car.TotalCharge})
        ' a residence is steered to FedEx Home Delivery
        Dim home = Carrier("90210", True)
        ' With ResidentialFlag set, class 1000 is refused and names the service to use instead,
        ' while class 1001 to the same address succeeds.
        Assert.False(home.GetRate(False, CCarrier.Carrier.FedEx, 1000))
        Assert.Equal("Please select FedEx Home Delivery® service to ship to this address", home.Message)
        Assert.True(home.GetRate(False, CCarrier.Carrier.FedEx, 1001))
        Assert.Equal(17.6D, home.BaseRate)
    End Sub

    <Fact>
    Public Sub CustomRatesReplaceTheBookRates()
        ' Only carrier rows below 100 switch to custom rates; the Finally clears the flag on every
        ' row so later tests see book rates again.
        Db.Table("UPDATE Carrier_User_Fees_0_T SET Use_Custom_Rates_BT = 1 WHERE Carrier_ID < 100")
        Try
            Dim car = Carrier("90210", False)
            Assert.True(car.GetRate(False, CCarrier.Carrier.UPS, 0))
            ' With custom rates the base drops from 15.2 to 12 and the total from 18.19875 to
            ' 13.715.
            Assert.Equal({12D, 13.715D}, {car.BaseRate, car.TotalCharge})
        Finally
            Db.Table("UPDATE Carrier_User_Fees_0_T SET Use_Custom_Rates_BT = 0")
        End Try
    End Sub

    <Fact>
    Public Sub NoRateWithoutZoneOrOverTheWeightLimit()
        ' No zone exists between the origin and 62701 in the test tables, so the rate lookup
        ' fails.
        Dim car = Carrier("62701", False)
        Assert.False(car.GetRate(False, CCarrier.Carrier.UPS, 0))
        car = Carrier("90210", False)
        ' 150 lb 1 oz is one ounce over the 150 lb limit; Message reports the limit in whole
        ' pounds.
        car.WeightLbs = 150 : car.WeightOzs = 1D
        Assert.False(car.GetRate(False, CCarrier.Carrier.UPS, 0))
        Assert.Equal("Overweight, Max = 150 lbs.", car.Message)
    End Sub

    <Fact>
    Public Sub IntraBmcZipsAreReadFromTheRatesFolder()
        ' A GUID-named folder keeps parallel runs apart; the trailing separator matches RatesDir's
        ' form.
        Dim dir = Path.Combine(Path.GetTempPath(), "bmc" & Guid.NewGuid().ToString("N")) & Path.DirectorySeparatorChar
        Directory.CreateDirectory(dir)
        ' Prefixes 627 and 628 share BMC 5 while 432 has 9, so only the first pair is intra-BMC.
        File.WriteAllText(dir & "IntraBMCZips.xml", "<BMCZips><Zip><ZipCode>627</ZipCode><BMC>5</BMC></Zip><Zip><ZipCode>628</ZipCode><BMC>5</BMC></Zip><Zip><ZipCode>432</ZipCode><BMC>9</BMC></Zip></BMCZips>")
        Try
            ' IntraBMCZips.xml is read from the folder given as the third constructor argument.
            Dim car As New CCarrier(Db.IniFile, BestWayFile, dir, False, "62801")
            Assert.True(car.IsIntraBMC("627", "628"))
            Assert.False(car.IsIntraBMC("432", "628"))
        Finally
            Directory.Delete(dir, True)
        End Try
    End Sub

    Private Function Calendar(ByVal country As String) As CCalendar
        Dim cal As New CCalendar(Db.IniFile, BestWayFile, RatesDir)
        ' This default ship date is the one the closed-day test counts its three weeks from; other
        ' tests override it.
        cal.ShipDate = #3/6/2026#
        cal.UserName = "JSMITH"
        cal.ShipFromZipCode = "43215"
        cal.ShipFromState = "OH"
        cal.ShipToZipCode = "90210"
        cal.ShipToCountry = country
        cal.WeightLbs = 3
        cal.WeightOzs = 2D
        Return cal
    End Function

    Private Shared Function Rows(ByVal view As DataView, ByVal filter As Func(Of DataRow, Boolean)) As DataRow()
        ' The rows keep the view's order, so tests that compare sequences rely on that order.
        Return view.Cast(Of DataRowView).Select(Function(v) v.Row).Where(filter).ToArray()
    End Function

    <Fact>
    Public Sub BestWayCalendarClosesChristmasAndNewYearAcrossTheYearEnd()
        Dim cal = Calendar("US")
        ' The ship date is moved so the calendar window spans the year end.
        cal.ShipDate = #12/21/2026#
        Assert.True(cal.GetCalendarData(False, False))
        ' from Monday 12/21, Christmas is day 5 and New Year's Day day 12
        Dim holidays = Rows(cal.CalendarView, Function(r) CBool(r("UserDefinedNonDeliveryDay")))
        ' Distinct is needed because a day can have several rows; days are numbered from the first
        ' calendar day.
        Assert.Equal({5, 12}, holidays.Select(Function(r) CInt(r("Day"))).Distinct())
        ' ClassID -1 marks a closed day rather than a carrier class.
        Assert.True(holidays.All(Function(r) CInt(r("ClassID")) = -1))
    End Sub

    <Fact>
    Public Sub BestWayCalendarMarksClosedDaysAndTheCheapestRate()
        ' The inserted row names the date that is day 9 in the calendar below, the only closed day
        ' marked as user-defined.
        Db.Table("INSERT INTO Best_Way_NonDelivery_Days_T VALUES (3, 10, 'Stocktaking')")
        Dim cal = Calendar("US")
        ' shipped on Friday, day 5 of the three weeks from Monday 3/2
        Assert.True(cal.GetCalendarData(False, False))
        Dim view = cal.CalendarView
        ' Days 1 to 21 cover three full weeks starting on a Monday.
        Assert.Equal(Enumerable.Range(1, 21), Rows(view, Function(r) True).Select(Function(r) CInt(r("Day"))).Distinct())
        Assert.Equal({5}, Rows(view, Function(r) r("ShipDay")).Select(Function(r) CInt(r("Day"))))
        ' Sundays and the stocktaking Tuesday get no delivery; only the latter is the user's own
        Dim closed = Rows(view, Function(r) {7, 9, 14, 21}.Contains(CInt(r("Day"))))
        Assert.True(closed.All(Function(r) CInt(r("ClassID")) = -1))
        ' One row per closed day in day order is assumed, so only the second row, day 9, is
        ' user-defined.
        Assert.Equal({False, True, False, False}, closed.Select(Function(r) CBool(r("UserDefinedNonDeliveryDay"))))
        ' next day air arrives Saturday for the Saturday fee at the Saturday commit time, else on Monday
        Dim nda = Rows(view, Function(r) CInt(r("ClassID")) = 1)
        ' Day 6 is Saturday and day 8 Monday; the Saturday delivery costs 95.42 − 78.54 = 16.88
        ' more.
        Assert.Equal({"6 12:00 P.M. 95.42", "8 10:30 A.M. 78.54"}, nda.Select(Function(r) r("Day") & " " & r("DeliveryBy") & " " & r("TotalRate")))
        ' the one cheapest rate is flagged: USPS Priority on Thursday
        Dim cheapest = Rows(view, Function(r) r("CheapestRate")).Single()
        ' CObj(11) makes the array Object, so the Integer, Integer and Decimal cells compare
        ' without conversion.
        Assert.Equal({CObj(11), 2051, 13.15D}, {cheapest("Day"), cheapest("ClassID"), cheapest("TotalRate")})
        ' The flagged row is also checked to be the true minimum over all open-day rows.
        Assert.Equal(13.15D, Rows(view, Function(r) CInt(r("ClassID")) <> -1).Min(Function(r) CDec(r("TotalRate"))))
    End Sub

    <Fact>
    Public Sub BestWayGridForAnInternationalShipment()
        Dim cal = Calendar("GB GREAT BRITAIN")
        ' True requests the international grid, which fills InternationalView instead of the
        ' calendar.
        Assert.True(cal.GetCalendarData(True, False))
        Dim grid = Rows(cal.InternationalView, Function(r) True)
        Assert.Equal({2584, 2580, 7, 3011}, grid.Select(Function(r) CInt(r("ClassID"))))
        ' The third row's total is 96.8 × 1.055 = 102.124, 5.5% above its base.
        Assert.Equal({CObj("UPS Worldwide Express"), 96.8D, 102.124D, "150 lbs."}, {grid(2)("ClassScreenName"), grid(2)("BaseRate"), grid(2)("TotalRate"), grid(2)("WeightLimit")})
    End Sub
End Class

''' <summary>001's address validation server (AddressValidationServer.exe) under Mono on a free port of 127.0.0.1.</summary>
Public Class AddressServerFixture
    Implements IDisposable

    ''' <summary>
    ''' Tests read Port to point the remote configuration at this process.
    ''' </summary>
    Public ReadOnly Port As Integer
    Private ReadOnly _server As Process

    Public Sub New()
        ' Same free-port trick as the SMTP test: the OS picks a port, which is released for the
        ' server to bind.
        Dim probe As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        probe.Start()
        Port = DirectCast(probe.LocalEndpoint, Net.IPEndPoint).Port
        probe.Stop()
        ' The working directory is the test output folder, where the server executable is looked
        ' up.
        _server = Process.Start(New ProcessStartInfo("mono", "AddressValidationServer.exe " & Port & " 127.0.0.1") With {
            .WorkingDirectory = AppDomain.CurrentDomain.BaseDirectory, .UseShellExecute = False, .RedirectStandardOutput = True})
        ' Reading the first output line blocks until the server prints it, so tests connect only
        ' after startup.
        _server.StandardOutput.ReadLine()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' xUnit disposes a class fixture after the last test of the class, so one server serves
        ' all its tests.
        _server.Kill()
        _server.WaitForExit()
    End Sub
End Class

''' <summary>Address validation through the database's procedures (AVOptions_T: Accumail on SQL Server) or the remote server.</summary>
Public Class AddressValidationDatabaseTests
    Inherits DatabaseTest
    Implements IClassFixture(Of AddressServerFixture)

    Private ReadOnly _server As AddressServerFixture

    Public Sub New(ByVal db As SqlServerFixture, ByVal server As AddressServerFixture)
        MyBase.New(db)
        _server = server
    End Sub

    ''' <summary>
    ''' State is given as "ca"; the good-address test expects "CA" back.
    ''' </summary>
    Private Function Validate(ByVal street As String, ByVal zip As String) As CAddressValidation
        Dim av As New CAddressValidation(Db.IniFile)
        av.InCompanyName = "Beacon Hardware"
        av.InAddress1 = street
        av.InCity = "Beverly Hills"
        av.InState = "ca"
        av.InZIPCode = zip
        av.ValidateAddress()
        Return av
    End Function

    <Fact>
    Public Sub ValidatesGoodAndBadAddressesOnSqlServer()
        ' The extra space and comma in the input come back normalized as "9 ELM RD SUITE 4".
        Dim good = Validate("9 Elm Rd.,  Suite 4", "90210-1234")
        Assert.True(good.AddressValidated)
        Assert.Equal({"9 ELM RD SUITE 4", "BEVERLY HILLS", "CA", "90210-1234"}, {good.OutAddress1, good.OutCity, good.OutState, good.OutZIPCode})
        ' Or of the two flags must be False, so neither is set.
        Assert.False(good.OutResidentialFlag Or good.Satori)
        ' A four-digit ZIP fails with result code "2", and an empty street gives "6".
        Dim bad = Validate("9 Elm Rd", "9021")
        Assert.False(bad.AddressValidated)
        Assert.Equal("2", bad.AVResultCode)
        Assert.StartsWith("The ZIP code was not found", bad.AVResultCodeMessage)
        Assert.Equal("6", Validate("", "90210").AVResultCode)
    End Sub

    <Fact>
    Public Sub ValidatesGoodAndBadAddressesOnTheRemoteServer()
        Db.Table("UPDATE AVRemote_T SET Server_Name_VC = '127.0.0.1', Port_Number_IN = " & _server.Port)
        ' Option 3 sends ValidateAddress to the server named in AVRemote_T; the Finally sets it
        ' back to 0.
        Db.Table("UPDATE AVOptions_T SET AV_Database_Options_IN = 3")
        ' a web host where no MailRoom Toolkit is registered: the engines' stand-ins load from a
        ' private folder that CreateObject does not search, so Accumail is asked through the wrapper
        Dim folder = Path.Combine(Path.GetTempPath(), "nosatori" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Path.Combine(folder, "engines"))
        ' The "*.dll*" pattern also copies AlvoTor.Tests.dll.config, the file the new domain uses
        ' as its configuration; only AddressEngines.dll goes into engines.
        For Each f In Directory.GetFiles(AppDomain.CurrentDomain.BaseDirectory, "*.dll*")
            File.Copy(f, Path.Combine(folder, If(Path.GetFileName(f) = "AddressEngines.dll", "engines", ""), Path.GetFileName(f)))
        Next
        ' PrivateBinPath lets the domain's loader find AddressEngines.dll in the engines
        ' subfolder.
        Dim domain = AppDomain.CreateDomain("nosatori", Nothing, New AppDomainSetup With {.ApplicationBase = folder, .PrivateBinPath = "engines", .ConfigurationFile = Path.Combine(folder, "AlvoTor.Tests.dll.config")})
        Try
            ' RemoteValidation derives from MarshalByRefObject, so this returns a proxy and
            ' Validate runs inside the new domain.
            Dim remote = DirectCast(domain.CreateInstanceAndUnwrap(GetType(RemoteValidation).Assembly.FullName, GetType(RemoteValidation).FullName), RemoteValidation)
            Assert.Equal({"True", "BEACON HARDWARE", "100 N MAIN ST", "SPRINGFIELD", "IL", "62701-4528", "3MNT", "", "The address has been successfully coded."}, remote.Validate(Db.IniFile, "100 north main street", "springfield", "il", "62701"))
            ' On failure the Out fields come back as Nothing while the result code and message are
            ' still filled.
            Assert.Equal({"False", Nothing, Nothing, Nothing, Nothing, Nothing, "", "6", "No street address was given."}, remote.Validate(Db.IniFile, "", "springfield", "il", "62701"))
        Finally
            ' Unloading comes before deleting the folder that holds the domain's assemblies.
            AppDomain.Unload(domain)
            Process.Start("rm", "-rf '" & folder & "'").WaitForExit()
            Db.Table("UPDATE AVOptions_T SET AV_Database_Options_IN = 0")
        End Try
    End Sub
End Class

''' <summary>ValidateAddress in another application domain; answers validated, Out* fields, correction and result codes.</summary>
Public Class RemoteValidation
    Inherits MarshalByRefObject

    Public Function Validate(ByVal ini As String, ByVal street As String, ByVal city As String, ByVal state As String, ByVal zip As String) As String()
        ' InAddress2 and InAddress3 are set to empty strings explicitly, leaving nothing from the
        ' object's defaults.
        Dim av As New CAddressValidation(ini) With {.InCompanyName = "Beacon Hardware", .InAddress1 = street, .InAddress2 = "", .InAddress3 = "", .InCity = city, .InState = state, .InZIPCode = zip}
        av.ValidateAddress()
        ' Returning only strings in an array lets the answer cross the domain boundary by value.
        Return {av.AddressValidated.ToString(), av.OutCompanyName, av.OutAddress1, av.OutCity, av.OutState, av.OutZIPCode, av.AVCorrectionCodes, av.AVResultCode, av.AVResultCodeMessage}
    End Function
End Class
