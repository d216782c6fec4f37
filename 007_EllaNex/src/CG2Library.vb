Imports System.IO
Imports System.Net

<ComClass("61ba2e65-d31a-4b85-a97f-e436a17d3287", "cd14a72e-155b-45cf-8ba3-7cb4ad1807ab", "2bd3b5bc-aad3-4b8a-a7b3-ab78cf863479")> _
Public Class CG2Library

#Region "Private Variables"
    'holds the dataset of zones
    Private _zones As New System.Data.DataSet
#End Region

#Region "Public Methods"
    '   Class ID, Interface ID, and Event ID for COM Interop (Do not edit above this line)
    Public Const ClassId As String = "61ba2e65-d31a-4b85-a97f-e436a17d3287"

    Public Const InterfaceId As String = "cd14a72e-155b-45cf-8ba3-7cb4ad1807ab"

    Public Const EventsId As String = "2bd3b5bc-aad3-4b8a-a7b3-ab78cf863479"

    'Loads the zone table for the class of service and returns the zone for the destination ZIP
    Public Function GetZone(ByVal fromZIP As String, ByVal toZIP As String, ByVal classOfService As Integer) As String
        Dim strPointTo As String = ""
        Dim strZoneColumn As String = ""
        Dim strFromPrefix As String = ""
        Dim strToZIP As String = ""

        'Test the classOfService variable. This indicates which rate 
        'file will be used to calculate the freight charges.

        Dim strPath As String = "C:\MCMG2\SQLUpdates\ZipToZone{0}"
        Select Case classOfService
            'Ground
            Case 0
                strPointTo = String.Format(strPath, "\UPS\UPS")
                strZoneColumn = "UPS_Ground"
                strFromPrefix = Left(fromZIP.Trim, 3)
                'UPS 3 Day
            Case 11
                strPointTo = String.Format(strPath, "\UPS\UPS")
                strZoneColumn = "UPS_3_Day"
                strFromPrefix = Left(fromZIP.Trim, 3)
                'UPS 2 Day
            Case 3
                strPointTo = String.Format(strPath, "\UPS\UPS")
                strZoneColumn = "UPS_2_Day"
                strFromPrefix = Left(fromZIP.Trim, 3)
                'UPS 2nd Day AM
            Case 14
                strPointTo = String.Format(strPath, "\UPS\UPS")
                strZoneColumn = "UPS_2_Day_AM"
                strFromPrefix = Left(fromZIP.Trim, 3)
                'UPS Next Day Saver
            Case 16
                strPointTo = String.Format(strPath, "\UPS\UPS")
                strZoneColumn = "UPS_Next_Day_Saver"
                strFromPrefix = Left(fromZIP.Trim, 3)
                'UPS Next Day Air
            Case 1, 20
                strPointTo = String.Format(strPath, "\UPS\UPS")
                strZoneColumn = "UPS_Next_Day"
                strFromPrefix = Left(fromZIP.Trim, 3)

                'FedEx Ground
            Case 1000, 1001
                strPointTo = String.Format(strPath, "\FedEx\FedEx")
                strZoneColumn = "FedEx_Ground"
                Select Case Left(fromZIP.Trim, 3)
                    Case "967", "968", "995", "996", "997", "998", "999"
                        strFromPrefix = Left(fromZIP.Trim, 5)
                    Case Else
                        strFromPrefix = Left(fromZIP.Trim, 3)
                End Select
                'USPS
            Case 2000 To 2999
                strPointTo = String.Format(strPath, "\USPS\USPS")
                strZoneColumn = "USPS"
                strFromPrefix = Left(fromZIP.Trim, 3)
                'FedEx Express
            Case 3000 To 3005
                strPointTo = String.Format(strPath, "\FedEx\FedEx")
                strZoneColumn = "FedEx_Express"
                Select Case Left(fromZIP.Trim, 3)
                    Case "967", "968", "995", "996", "997", "998", "999"
                        strFromPrefix = Left(fromZIP.Trim, 5)
                    Case Else
                        strFromPrefix = Left(fromZIP.Trim, 3)
                End Select
                'DHL
            Case 9000 To 9010
                strPointTo = String.Format(strPath, "\DHL\DHL")
                strZoneColumn = "DHL"
                strFromPrefix = Left(fromZIP.Trim, 3)
            Case Else
                Return "NO ZONE"
        End Select

        'Test the toZip, if its to one of the listed destinations, the rate is 
        'based off of the full postal code, not just the first three digits.
        Select Case Left(toZIP.Trim, 3)
            Case "967", "968", "995", "996", "997", "998", "999"
                strToZIP = Left(toZIP.Trim, 5)
            Case Else
                strToZIP = Left(toZIP.Trim, 3)
        End Select

        'Now, load the XML file
        If LoadXMLData(strPointTo.Trim & strFromPrefix.Trim & ".xml") = True Then
            Dim rows() As DataRow

            'Filter the Dataset table based on the destination zip, the object will loop through the table looking
            'for records where this value matches the destination zip and then return that record so you can move through it
            rows = _zones.Tables(0).Select("ToZip = '" & strToZIP.Trim.Replace("'", "''") & "'")
            For Each row As DataRow In rows
                Return Convert.ToDecimal(row(strZoneColumn))
            Next
        End If
        'If for some reason this doesn't work just return that we don't have a zone
        Return "NO ZONE"
    End Function


    'This is a custom event log writing routine for G2, we are going to use this because we do not have the ability
    'to use a windows service so we will use our own event log that every computer will have
    Public Sub LogInEventViewer(ByVal message As String, ByVal eventType As System.Diagnostics.EventLogEntryType)
        Try
            'first check to see if we have a G2 event log source, if not we need to create one
            CheckForG2EventSource()
            'Now write the event to the event log
            System.Diagnostics.EventLog.WriteEntry("MCM", message, eventType, 1000)
        Catch ex As Exception

        End Try
    End Sub

    'this overloaded version makes it easy to send the exception stack along with the message you want to log
    Public Sub LogInEventViewer(ByVal ex As Exception, ByVal eventType As System.Diagnostics.EventLogEntryType)
        Dim eventLogString As String = ""
        Try
            'first check to see if we have a G2 event log source, if not we need to create one
            CheckForG2EventSource()
            eventLogString = "Message: " & ex.Message & vbNewLine & vbNewLine & "Stack: " & ex.StackTrace
            'Now write the event to the event log
            System.Diagnostics.EventLog.WriteEntry("MCM", eventLogString, eventType, 1000)
        Catch e As Exception

        End Try
    End Sub

    'this well call the code to check if the window event log source is there for our app and create it if its not
    Private Sub CheckForG2EventSource()
        Try
            If System.Diagnostics.EventLog.SourceExists("MCM") = False Then
                System.Diagnostics.EventLog.CreateEventSource("MCM", "MCMG2")
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Function LoadXMLData(ByVal xmlDocument As String) As Boolean
        Try
            _zones.Tables.Clear()
            If File.Exists(xmlDocument.Trim) = True Then
                _zones.ReadXml(xmlDocument.Trim)
                If _zones.Tables.Count > 0 Then
                    Return True
                End If
            End If
            Return False
        Catch ex As Exception
            Return False
        End Try
    End Function

    'in order for other computers to see the updates in the xml file we need to provide a valid ms last modified date
    Public Function GetCurrentDateTimeInRFC2822Format() As String
        Try
            ' Get the current date and time.
            Dim currentDateTime As DateTime = DateTime.Now
            Dim dateTimeString As String = currentDateTime.ToString("r")
            ' Get the time zone offset.
            Dim currentTimeZone As TimeZone = TimeZone.CurrentTimeZone
            Dim offset As String = currentTimeZone.GetUtcOffset(currentDateTime).ToString()
            If Not offset.StartsWith("-") Then
                offset = "+" & offset
            End If
            offset = offset.Substring(0, 6)
            offset = offset.Replace(":", String.Empty)
            ' Replace the GMT zone indicator with the hour and minute offset.
            ' Format is +HHMM or -HHMM (according to RFC 2822).
            dateTimeString = dateTimeString.Replace("GMT", offset)
            Return dateTimeString
        Catch ex As Exception
            Me.LogInEventViewer(ex, System.Diagnostics.EventLogEntryType.Error)
            Return String.Empty
        End Try
    End Function

    'this will check a web site to see if there is software that needs to be deployed to the computers
    Public Function CheckForG2WebUpdates(ByRef strLatestVersion As String) As Integer
        ' 0 - Error in code
        ' 1 - could not get to either address
        ' 2 - could not get to live site but were able to get to the generic site
        ' 3 - connected to a live site but G2 is not listed as a product
        ' 4 - G2 is listed, the latest version is returned
        Dim objProcessXML As New CProcessXML()
        Dim strNewVersionURL As String
        Dim strBackUpURL As String
        Dim strResponse As String
        Dim request As HttpWebRequest = Nothing
        Dim response As HttpWebResponse = Nothing
        Dim objErrorLog As New CErrorLog

        Try
            'get the site addresses from the XML in the local database directory
            'this is done so addresses can be changed easily if they ever change
            objProcessXML.ProcessXMLFile("C:\MCMG2\Local DBs\Http_ReDirects.xml", "PRIVARIADownloads")
            strNewVersionURL = objProcessXML.G2URL

            objProcessXML.ProcessXMLFile("C:\MCMG2\Local DBs\Http_ReDirects.xml", "GenericSite")
            strBackUpURL = objProcessXML.G2URL

            ' Get the original response.
            Try
                request = WebRequest.Create(strNewVersionURL)
                request.Timeout = 5000
                response = request.GetResponse()

                ' we got to the site, read in the response, to see if G2 is listed as a product
                strResponse = New StreamReader(response.GetResponseStream).ReadToEnd
            Catch wex As Exception
                Try
                    ' log the issue
                    objErrorLog.ErrorMsgLog("CheckForG2WebUpdates", "CG2Library", wex.Message, wex.StackTrace)
                    'we could not get to the original, try the back up
                    request = WebRequest.Create(strBackUpURL)
                    request.Timeout = 5000
                    response = request.GetResponse()
                Catch exIn As Exception
                    ' this is bad, we cannot get to either and we probably do not have good internet so return 1
                    Return 1
                End Try
                ' we got here then we at least got to the back-up, so our connection is good
                ' return the back-up code so the app can try to get to the back-up
                Return 2
            End Try

            'see if they even have G2 as a reference on their site
            If strResponse.Contains("Product: Generation 2 Family") = True Then
                ' ok good we did get to the web site and found G2 is listed on the site,
                ' now read the version listed for it
                Dim g2Products As String = strResponse.Substring(strResponse.IndexOf("Product: Generation 2 Family"))
                strLatestVersion = g2Products.Substring(g2Products.IndexOf("Version") + 8, 8).Trim().Replace(".", "")
                Return 4
            End If
            ' we got to the site but G2 is not listed on it
            Return 3
        Catch ex As Exception
            ' this is a general error, log the error and return a 0
            objErrorLog.ErrorMsgLog("CheckForG2WebUpdates", "CG2Library", ex.Message, ex.StackTrace)
            Return 0
        Finally
            If response IsNot Nothing Then
                response.Close()
            End If
            request = Nothing
            objErrorLog = Nothing
        End Try
    End Function

#End Region


End Class
