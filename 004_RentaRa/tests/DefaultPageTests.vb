Imports System.IO
Imports System.Text.RegularExpressions
Imports Xunit

''' <summary>Default.aspx (Request To Ship, Address Book, Inquiry) through the web host, behind TestSession.aspx's login.</summary>
Public Class DefaultPageTests
    Implements IClassFixture(Of SiteFixture)

    Private ReadOnly _site As SiteFixture

    Public Sub New(ByVal site As SiteFixture)
        _site = site
    End Sub

    Private Function Open(ByVal user As String, ByVal password As String, Optional ByVal transPerDay As Integer = -1, Optional ByVal avLevel As Integer = 0) As Browser
        Dim b As New Browser(_site.Url)
        Assert.True(b.LogInAs(user, password, transPerDay, avLevel), b.Page)
        b.Get("Default.aspx")
        Return b
    End Function

    ' Presses a button (its name posted as a browser does) with the given field edits
    Private Shared Function Click(ByVal b As Browser, ByVal button As String, ByVal ParamArray fields As String()) As String
        Return b.Post("Default.aspx", {button, "x"}.Concat(fields).ToArray())
    End Function

    ' An auto-postback control's change (__doPostBack)
    Private Shared Function Change(ByVal b As Browser, ByVal target As String, ByVal ParamArray fields As String()) As String
        Return b.Post("Default.aspx", {"__EVENTTARGET", target, "__EVENTARGUMENT", ""}.Concat(fields).ToArray())
    End Function

    Private Shared Function Value(ByVal page As String, ByVal name As String) As String
        Dim m As Match = Regex.Match(Regex.Match(page, "<input[^>]*name=""" & name & """[^>]*>").Value, "value=""([^""]*)""")
        Return Net.WebUtility.HtmlDecode(m.Groups(1).Value)
    End Function

    Private Shared Function Text(ByVal page As String, ByVal id As String) As String
        Dim m As Match = Regex.Match(page, "<span id=""" & id & """[^>]*>(.*?)</span>", RegexOptions.Singleline)
        Return If(m.Success, m.Groups(1).Value, "")
    End Function

    ' Runs a statement on the site's database as the shipping station or the EMS system writes it (@now: the time)
    Private Sub Execute(ByVal sql As String)
        Dim ini As String = File.ReadAllText(Path.Combine(_site.Site, "App_Data", "Connection", "MCMG2.INI"))
        Using conn As New Data.SqlClient.SqlConnection(ini.Substring(ini.IndexOf("User ID"))), cmd As New Data.SqlClient.SqlCommand(sql, conn)
            conn.Open()
            cmd.Parameters.AddWithValue("@now", Date.Now)
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ' The site's settings with the request e-mail turned on, to 127.0.0.1:port
    Private Function MailTo(ByVal port As Integer) As AlvoTor.CConfig
        Dim cfg As New AlvoTor.CConfig(Path.Combine(_site.Site, "App_Data", "Config", "RentaRaConfig.xml"))
        cfg.SendEmail = True : cfg.EmailOnDemandOption = False : cfg.SMTPHost = "127.0.0.1" : cfg.SMTPPort = port
        cfg.FromEmailAddress = "webview@example.com" : cfg.ToEmailAddress = "shipping@example.com"
        Return cfg
    End Function

    ' Submits a 1 lb request to the address book's C1002 by USPS in the given class, or with no carrier chosen
    Private Shared Function Submit(ByVal b As Browser, Optional ByVal classId As String = Nothing) As String
        Click(b, "btnAddBookSearch", "txtFindAddBook", "C1002", "ddlAddBookMatchBy", "2")
        Change(b, "txtLbs", "rblShipType", "0", "txtLbs", "1")
        If classId Is Nothing Then Return Click(b, "btnSubmit", "hdnWidth", "1024", "hdnHeight", "768")
        Change(b, "ddlCarriers", "ddlCarriers", "1")
        Return Click(b, "btnSubmit", "ddlClasses", classId, "hdnWidth", "1024", "hdnHeight", "768")
    End Function

    ' A local SMTP sink on 127.0.0.1 for one client: answers its commands and keeps the message it was sent
    Private Shared Function SmtpSink(ByRef port As Integer) As Threading.Tasks.Task(Of String)
        Dim listener As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        listener.Start()
        port = CType(listener.LocalEndpoint, Net.IPEndPoint).Port
        Return Threading.Tasks.Task.Run(
            Function()
                Using client As Net.Sockets.TcpClient = listener.AcceptTcpClient(), r As New StreamReader(client.GetStream()), w As New StreamWriter(client.GetStream())
                    Dim mail As New Text.StringBuilder(), line As String = "", inData As Boolean = False
                    w.AutoFlush = True : w.NewLine = vbCrLf
                    w.WriteLine("220 sink")
                    While line IsNot Nothing AndAlso Not line.StartsWith("QUIT")
                        line = r.ReadLine()
                        If inData Then
                            If line = "." Then inData = False : w.WriteLine("250 OK") Else mail.AppendLine(line)
                        ElseIf line IsNot Nothing Then
                            inData = line.StartsWith("DATA")
                            w.WriteLine(If(inData, "354 go on", "250 OK"))
                        End If
                    End While
                    listener.Stop()
                    Return mail.ToString()
                End Using
            End Function)
    End Function

    <Fact>
    Public Sub AddressBookSearchAddEditDelete()
        Dim b As Browser = Open("ADMIN", "admin")
        ' search: one match is loaded with its attention, into the ship-to as well
        Dim page As String = Click(b, "btnAddBookSearch", "txtFindAddBook", "C1001", "ddlAddBookMatchBy", "2")
        Assert.Equal("Acme Supply", Value(page, "txtAddBookName"))
        Assert.Equal("Springfield 62701", Value(page, "txtShipToCity") & " " & Value(page, "txtShipToZipCode"))
        Assert.Contains(">RECEIVING</option>", page)
        ' add: a new ship-to with an attention (through the popup) and its e-mail
        Click(b, "btnAddNewAddBook")
        page = Click(b, "btnAddAttn", "txtAddBookNumber", "T900", "txtAddBookName", "Test Depot", "txtAddBookAdd1", "1 Dock Way",
                     "txtAddBookZipCode", "62701", "txtAddBookCity", "SPRINGFIELD", "txtAddBookState", "IL", "txtAddBookPhone", "217-555-0100")
        Assert.Contains("o.show()", page.Substring(page.IndexOf("window.__act['mpeAddBookNewAttn']")))
        page = Click(b, "btnSaveNewAttn", "txtNewAttnName", "Jo Dock", "txtNewAttnPhone", "217-555-0101")
        Assert.Contains(">JO DOCK</option>", page)
        page = Click(b, "btnSaveAddBook", "chkEnableAttnEmail", "on", "txtAddBookAttnEmail1", "jo@dock.example")
        Assert.Equal("Address Book Record successfully ADDED.", Text(page, "lblAddBookMsg"))
        ' edit
        page = Click(b, "btnAddBookSearch", "txtFindAddBook", "T900", "ddlAddBookMatchBy", "2")
        Assert.Equal("TEST DEPOT", Value(page, "txtAddBookName").ToUpper())
        page = Click(b, "btnSaveAddBook", "txtAddBookName", "Test Depot East")
        Assert.Equal("Address Book Record successfully UPDATED.", Text(page, "lblAddBookMsg"))
        page = Click(b, "btnAddBookSearch", "txtFindAddBook", "T900", "ddlAddBookMatchBy", "2")
        Assert.Equal("TEST DEPOT EAST", Value(page, "txtAddBookName").ToUpper())
        Assert.Equal("jo@dock.example", Value(page, "txtAddBookAttnEmail1"))
        ' address validation through the popup (the EMS system set to StreetRite on the SQL path)
        Execute("UPDATE AVOptions_T SET AV_Options_IN = 2")
        b = Open("ADMIN", "admin", avLevel:=1)
        Click(b, "btnAddBookSearch", "txtFindAddBook", "T900", "ddlAddBookMatchBy", "2")
        page = Click(b, "btnValidate", "txtAddBookZipCode", "6270")
        Assert.Contains("window.__act['mpeAddValidation']; if (true)", page)
        Assert.Contains("UNABLE TO VALIDATE", page)
        page = Click(b, "btnAcceptDirty")
        Assert.Contains("window.__act['mpeAddValidation']; if (false)", page)
        ' a validated address: the popup shows it with ACCEPT, which fills it in
        page = Click(b, "btnValidate", "txtAddBookZipCode", "62701", "txtAddBookAdd1", "17 north lake st.")
        Assert.Contains("17 NORTH LAKE ST <br />", page)
        Assert.Contains("value=""ACCEPT""", page)
        Assert.Equal("17 NORTH LAKE ST", Value(Click(b, "btnAcceptClean"), "txtAddBookAdd1"))
        ' delete
        Click(b, "btnDelete")
        page = Click(b, "btnAddBookSearch", "txtFindAddBook", "T900", "ddlAddBookMatchBy", "2")
        Assert.Equal("", Value(page, "txtAddBookName"))
    End Sub

    <Fact>
    Public Sub RequestToShipRateAndSubmit()
        Dim port As Integer
        Dim sent As Threading.Tasks.Task(Of String) = SmtpSink(port)
        Dim cfg As AlvoTor.CConfig = MailTo(port)
        cfg.USPSCertifiedForms = True : cfg.USPSCertifiedFormsURL = "127.0.0.1/forms" : cfg.USPSCertifiedFormsLoginId = "certuser"
        Assert.True(cfg.UpdateConfigFile())
        Dim b As Browser = Open("ADMIN", "admin")
        ' the ship-to search of the Request To Ship tab lists the address book's matches
        Dim page As String = Click(b, "btnAddressSearch", "txtFindAddress", "C100", "ddlAddressMatchBy", "1")
        Assert.Contains("C1001", page)
        Assert.Contains("C1002", page)
        ' ship-to from the address book
        page = Click(b, "btnAddBookSearch", "txtFindAddBook", "C1002", "ddlAddBookMatchBy", "2")
        Assert.Equal("C1002", Value(page, "txtShipToNumber"))
        Assert.Equal("90210", Value(page, "txtShipToZipCode"))
        ' weight, carrier and class: the rate
        page = Change(b, "txtLbs", "rblShipType", "0", "txtLbs", "2")
        page = Change(b, "ddlCarriers", "ddlCarriers", "1")
        page = Change(b, "ddlClasses", "ddlClasses", "2051")
        Assert.NotEqual("", Value(page, "txtTotalRate"))
        ' USPS certified mail with return receipt adds its fees
        page = Change(b, "chkCertMail", "chkCertMail", "on")
        page = Change(b, "chkReturnReceipt", "chkReturnReceipt", "on")
        Assert.NotEqual("", Value(page, "txtSpecialServices"))
        Assert.Contains("window.open('http://127.0.0.1/forms/generateCertified_NP.aspx?UserID=certuser", Click(b, "btnPrintCertForm"))
        ' the best-way calendar, 4 lb shipped on a Tuesday: UPS 3 Day Select arrives on the Friday, no Saturday delivery;
        ' a day's class picked as ProcessCalendarSelection posts it; the next week's Wednesday and Thursday are both holidays
        Dim shipDate As Date = Date.Today.AddDays((9 - CInt(Date.Today.DayOfWeek)) Mod 7)
        For Each holiday As Date In {shipDate.AddDays(8), shipDate.AddDays(9)}
            Execute(String.Format("INSERT INTO Best_Way_NonDelivery_Days_T VALUES ({0}, {1}, 'Stocktaking')", holiday.Month, holiday.Day))
        Next
        page = Click(b, "btnBestWay", "txtLbs", "4", "txtShipDate", shipDate.ToString("MM/dd/yyyy"))
        Assert.Contains("window.__act['mpeCalendar']; if (true)", page)
        Assert.Contains("SHIP DATE", page)
        Assert.Matches(">UPS UPS 3DS</td>(<td[^>]*>[^<]*</td>){9}<td[^>]*>0</td>", page)
        Dim pick As Match = Regex.Match(page, "ProcessCalendarSelection[^>]*>\s*<td[^>]*>USPS [^<]*</td>(?:<td[^>]*>[^<]*</td>){8}<td[^>]*>(\d+)</td>")
        Assert.True(pick.Success)
        page = b.Post("Default.aspx", "__EVENTTARGET", "ddlCarriers", "__EVENTARGUMENT", "AutoSelect," & pick.Groups(1).Value, "ddlCarriers", "1")
        Assert.Matches("<option selected=""selected"" value=""" & pick.Groups(1).Value & """>", page)
        ' submit: stored, e-mailed, shown on the RTS form, reprinted
        page = Change(b, "ddlClasses", "ddlClasses", "2051")
        page = Click(b, "btnSubmit", "txtNotes", "Fragile", "hdnWidth", "1024", "hdnHeight", "768")
        Assert.Equal("RTS Transaction successfully submitted", Text(page, "lblSubmitMessage"))
        Dim id As String = Text(page, "lblID")
        Assert.Matches("^RTS\d+$", id)
        Assert.Contains("RTSForm.aspx", page)
        Assert.True(sent.Wait(15000))
        Assert.Contains("RTS ID: " & id, sent.Result)
        Assert.Contains(id, b.Get("RTSForm.aspx"))
        Assert.Contains("ImageGenerator.aspx?imgtext=" & id, b.Page)
        b.Get("Default.aspx")
        Assert.Contains("RTSForm.aspx", Click(b, "btnReprint", "hdnWidth", "1024", "hdnHeight", "768"))
    End Sub

    <Fact>
    Public Sub SubmitRefusesMissingFieldsAndPastTheDailyCap()
        Dim cfg As New AlvoTor.CConfig(Path.Combine(_site.Site, "App_Data", "Config", "RentaRaConfig.xml"))
        cfg.ShipToAddressRequired = True
        Assert.True(cfg.UpdateConfigFile())
        Dim b As Browser = Open("JSMITH", "ship")
        Dim page As String = Click(b, "btnSubmit", "rblShipType", "0", "hdnWidth", "1024", "hdnHeight", "768")
        Assert.Equal("Please complete ALL required sections", Text(page, "lblSubmitMessage"))
        Assert.StartsWith("The item can NOT be recorded!", Text(Submit(Open("JSMITH", "ship", 0), "2051"), "lblSubmitMessage"))
    End Sub

    <Fact>
    Public Sub InquiryFindsDetailsReprintsAndTracks()
        ' a shipped USPS package (as the shipping station records it) with its tracking number
        Execute("INSERT INTO Transaction_Main_T (Carrier_ID, CarrierNumberID_IN, NumberOfPieces_IN, Ounces_FL, Total_Charges_MN, System_Date_Time_DT, Manifest_Date_Time_DT, Tracking_Number_VC, Machine_Operator_VC, " &
                "Package_Number_VC, RTS_ID_VC, RTS_Create_Date_VC, Ship_To_Name_VC, Ship_To_Attention_Name_VC, Ship_To_Address_1_VC, Ship_To_Address_2_VC, Ship_To_Address_3_VC, Ship_To_City_VC, Ship_To_State_VC, Ship_To_Zip_Code_VC, Ship_To_Country_VC) " &
                "VALUES (2051, 1, 1, 16, 9.55, @now, @now, '9405511899223197428490', 'ADMIN', '1', 'RTS7', '', 'Beacon Hardware', 'FRONT DESK', '9 Elm Rd', '', '', 'Beverly Hills', 'CA', '90210', 'US')")
        Dim b As Browser = Open("ADMIN", "admin")
        Dim today As String = Date.Today.ToString("MM/dd/yyyy")
        Dim page As String = Change(b, "ddlInquirySearchType", "ddlInquirySearchType", "1")
        page = Click(b, "btnInquirySearch", "ddlInquirySearchType", "1", "txtInquiryFromDate", today, "txtInquiryToDate", today)
        Assert.Equal("9405511899223197428490", Value(page, "txtInqTracking"))
        page = Click(b, "btnInquiryTrackIt")
        Assert.Matches("window.open\('https://tools.usps.com/[^']*9405511899223197428490'\);", page)
        page = Click(b, "btnInquiryReprint", "hdnWidth", "1024", "hdnHeight", "768")
        Assert.Contains("RTSForm.aspx?inquiry=true", page)
        ' two requests submitted on the page (the first with no carrier: it takes the default class), then one in auto mode: it writes its XML file and e-mails its own ID and class
        Dim first As String = Text(Submit(b), "lblID"), second As String = Text(Submit(b, "2051"), "lblID")
        Dim port As Integer
        Dim sent As Threading.Tasks.Task(Of String) = SmtpSink(port)
        Assert.True(MailTo(port).UpdateConfigFile())
        b.Get("TestAuto.aspx")
        b.Get("Default.aspx")
        page = Submit(b, "2160")
        Assert.Contains("window.close();", page)
        Dim written As String = Assert.Single(Directory.GetFiles(Path.Combine(_site.Site, "XML"), "ADMIN_RTS*.xml"))
        Dim auto As String = Path.GetFileNameWithoutExtension(written).Substring(6)
        Assert.Contains("<RTS ID=""" & auto.Substring(3) & """>", File.ReadAllText(written))
        Assert.True(sent.Wait(15000))
        Assert.Contains("RTS ID: " & auto, sent.Result)
        Assert.Contains("Class: USPS Express Mail", sent.Result)
        ' all three wait as pending: listed (as counted) newest first, and the first is reprinted
        page = Click(b, "btnInquirySearch", "ddlInquirySearchType", "0", "txtInquiryFromDate", today, "txtInquiryToDate", today)
        Assert.Matches(New Regex(String.Format("<td>{0}</td>.*<td>{1}</td>.*<td>{2}</td>", auto.Substring(3), second.Substring(3), first.Substring(3)), RegexOptions.Singleline), page)
        b.Post("Default.aspx", "__EVENTTARGET", "grdInquiry", "__EVENTARGUMENT", "Select$2")
        Assert.DoesNotContain("A possible ERROR occurred while loading record", b.Page)
        Assert.Equal(first, Value(b.Page, "txtInqRTSId"))
        Assert.Equal("Not Selected", Value(b.Page, "txtInqService"))
        Assert.Contains("RTSForm.aspx?inquiry=true", Click(b, "btnInquiryReprint", "hdnWidth", "1024", "hdnHeight", "768"))
        Assert.Contains(first, b.Get("RTSForm.aspx?inquiry=true"))
    End Sub

    <Fact>
    Public Sub RequestToShipByHandWithAccountsAndInternationalGrid()
        Dim b As Browser = Open("ADMIN", "admin")
        ' a ship-to entered by hand: the ZIP fills in city and state
        Dim page As String = Click(b, "btnNewShipToCityStateLookup", "hdnNewShipToFlag", "1", "txtNewShipToZipCode", "90210")
        Assert.Equal("BEVERLY HILLS", Value(page, "txtNewShipToCity"))
        Assert.Equal("CA", Value(page, "txtNewShipToState"))
        ' an account found by its number
        page = Click(b, "btnAcct1Search", "txtFindAcct1", "1010", "ddlAcct1MatchBy", "2")
        Assert.Equal("Sales East", Value(page, "txtAcct1Name"))
        ' rate and submit to the new ship-to, which joins the address book
        Change(b, "txtLbs", "rblShipType", "0", "txtLbs", "3", "txtNewShipToNumber", "H100", "txtNewShipToName", "Hand Co", "txtNewShipToAdd1", "5 Oak St",
               "txtNewShipToPhone", "217-555-0199", "txtNewShipToAttnName", "Pat")
        Change(b, "ddlCarriers", "ddlCarriers", "1")
        page = Click(b, "btnSubmit", "ddlClasses", "2051", "hdnWidth", "1024", "hdnHeight", "768")
        Assert.Equal("RTS Transaction successfully submitted", Text(page, "lblSubmitMessage"))
        Assert.Equal("HAND CO", Value(Click(b, "btnAddBookSearch", "txtFindAddBook", "H100", "ddlAddBookMatchBy", "2"), "txtAddBookName").ToUpper())
        ' a Canadian ship-to gets the international best-way grid
        page = Change(b, "ddlNewShipToCountries", "hdnNewShipToFlag", "1", "ddlNewShipToCountries", "CA-CANADA")
        page = Click(b, "btnBestWay", "hdnNewShipToFlag", "1", "txtNewShipToZipCode", "K1A 0B1", "txtNewShipToCity", "OTTAWA", "txtNewShipToState", "ON")
        Assert.Contains("window.__act['mpeIntlBestWay']; if (true)", page)
        Assert.Contains("ProcessIntlBestWaySelection(", page)
    End Sub
End Class
