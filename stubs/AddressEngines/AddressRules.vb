' Stand-in for the address engines' national database (AccuMail Gold, Street-Rite, MailRoom
' Toolkit), shared by the three engine stand-ins in this folder. There is no USPS data here: an
' address is tidied (trimmed, spaces collapsed, punctuation dropped, upper-cased), the street's
' suffix, directional and unit words are abbreviated, the ZIP is split into ZIP and plus-4, a
' plus-4 is worked out from the street when none is given, and the address fails where the street
' is missing, where both city/state and ZIP are missing, or where the ZIP is not 5 or 9 digits.
' The data counts as published on the first of the month and good for 105 days.
Imports System.Collections.Generic
Imports System.Globalization
Imports System.Text.RegularExpressions

Friend Enum AddressFault
    None
    NoStreet
    NoCityStateZip
    BadZip
End Enum

Friend Class CheckedAddress
    Public Company, Street, Street2, City, State, Zip, Plus4 As String
    Public Fault As AddressFault
    Public SuffixChanged, DirectionalChanged, Plus4Assigned As Boolean
    Public HasPrimaryNumber, Residential As Boolean
End Class

Friend Module AddressRules

    Private ReadOnly Suffixes As New Dictionary(Of String, String) From {
        {"STREET", "ST"}, {"AVENUE", "AVE"}, {"ROAD", "RD"}, {"DRIVE", "DR"}, {"BOULEVARD", "BLVD"},
        {"LANE", "LN"}, {"COURT", "CT"}, {"PLACE", "PL"}, {"PARKWAY", "PKWY"}, {"HIGHWAY", "HWY"},
        {"CIRCLE", "CIR"}, {"TERRACE", "TER"}, {"SUITE", "STE"}, {"APARTMENT", "APT"}, {"FLOOR", "FL"}}
    Private ReadOnly Directionals As New Dictionary(Of String, String) From {
        {"NORTH", "N"}, {"SOUTH", "S"}, {"EAST", "E"}, {"WEST", "W"},
        {"NORTHEAST", "NE"}, {"NORTHWEST", "NW"}, {"SOUTHEAST", "SE"}, {"SOUTHWEST", "SW"}}

    Friend Function DaysRemaining() As Integer
        Dim published As New Date(Today.Year, Today.Month, 1)
        Return (published.AddDays(105) - Today).Days
    End Function

    Friend Function Tidy(ByVal text As String) As String
        If text Is Nothing Then Return ""
        Return Regex.Replace(Regex.Replace(text, "[.,]", " "), "\s+", " ").Trim().ToUpperInvariant()
    End Function

    Friend Function MixedCase(ByVal text As String) As String
        Return CultureInfo.InvariantCulture.TextInfo.ToTitleCase(text.ToLowerInvariant())
    End Function

    Friend Function Check(ByVal company As String, ByVal street As String, ByVal street2 As String, ByVal city As String,
                          ByVal state As String, ByVal zip As String, ByVal plus4 As String, ByVal standardizeStreets As Boolean) As CheckedAddress
        Dim a As New CheckedAddress
        a.Company = Tidy(company)
        a.Street = Tidy(street)
        a.Street2 = Tidy(street2)
        a.City = Tidy(city)
        a.State = Tidy(state)
        a.Residential = (a.Company = "")
        Dim zipDigits As String = Tidy(zip).Replace("-", "").Replace(" ", "")
        Dim givenPlus4 As String = Tidy(plus4)

        If a.Street = "" Then
            a.Fault = AddressFault.NoStreet
        ElseIf zipDigits = "" AndAlso (a.City = "" OrElse a.State = "") Then
            a.Fault = AddressFault.NoCityStateZip
        ElseIf zipDigits <> "" AndAlso Not Regex.IsMatch(zipDigits, "^(\d{5}|\d{9})$") Then
            a.Fault = AddressFault.BadZip
        End If
        If a.Fault <> AddressFault.None Then Return a

        If standardizeStreets Then
            a.Street = Standardize(a.Street, a)
            a.Street2 = Standardize(a.Street2, a)
        End If
        a.HasPrimaryNumber = Regex.IsMatch(a.Street, "\d")
        a.Zip = If(zipDigits.Length >= 5, zipDigits.Substring(0, 5), "")
        If zipDigits.Length = 9 Then
            a.Plus4 = zipDigits.Substring(5)
        ElseIf Regex.IsMatch(givenPlus4, "^\d{4}$") Then
            a.Plus4 = givenPlus4
        ElseIf a.Zip <> "" AndAlso a.HasPrimaryNumber Then
            a.Plus4 = WorkOutPlus4(a.Street)
            a.Plus4Assigned = True
        Else
            a.Plus4 = ""
        End If
        Return a
    End Function

    ''' <summary>
    ''' The field-buffer engines (AccuMail Gold, Street-Rite): codes the fields set into results and
    ''' answers whether the address was coded; on a failure results hold only ERRORCODE.
    ''' </summary>
    Friend Function CodeBuffers(ByVal fields As Dictionary(Of String, String), ByVal results As Dictionary(Of String, String),
                                ByVal standardizeStreets As Boolean, ByVal useMixedCase As Boolean) As CheckedAddress
        Dim field As Func(Of String, String) = Function(n) If(fields.ContainsKey(n), fields(n), "")
        results.Clear()
        Dim a As CheckedAddress = Check(field("COMPANY"), field("STREET"), field("STREET2"), field("CITY"),
                                        field("STATE"), field("ZIP"), field("PLUS4"), standardizeStreets)
        Select Case a.Fault
            Case AddressFault.NoStreet
                results("ERRORCODE") = "6"
                Return a
            Case AddressFault.NoCityStateZip, AddressFault.BadZip
                results("ERRORCODE") = "2"
                Return a
        End Select
        Dim mixed As Func(Of String, String) = Function(t) If(useMixedCase, MixedCase(t), t)
        results("COMPANY") = mixed(a.Company)
        results("STREET") = mixed(a.Street)
        results("STREET2") = mixed(a.Street2)
        results("CITY") = mixed(a.City)
        results("STATE") = a.State
        results("ZIP") = a.Zip
        results("PLUS4") = a.Plus4
        results("ERRORCODE") = ""
        Dim corrections As String = ""
        If a.SuffixChanged OrElse a.DirectionalChanged Then corrections &= "3"
        If a.SuffixChanged Then corrections &= "M"
        If a.DirectionalChanged Then corrections &= "N"
        If a.Plus4Assigned Then corrections &= "T"
        results("Corrections") = corrections
        Return a
    End Function

    Private Function Standardize(ByVal street As String, ByVal a As CheckedAddress) As String
        Dim words() As String = street.Split(" "c)
        For i As Integer = 0 To words.Length - 1
            If Suffixes.ContainsKey(words(i)) Then
                words(i) = Suffixes(words(i))
                a.SuffixChanged = True
            ElseIf Directionals.ContainsKey(words(i)) Then
                words(i) = Directionals(words(i))
                a.DirectionalChanged = True
            End If
        Next
        Return String.Join(" ", words)
    End Function

    ''' <summary>
    ''' The block (house number / 100) and the street name give the same plus-4 for every house
    ''' on that block.
    ''' </summary>
    Private Function WorkOutPlus4(ByVal street As String) As String
        Dim m As Match = Regex.Match(street, "^(\d+)\s*(.*)$")
        Dim digits As String = If(m.Success, m.Groups(1).Value, "0")
        Dim block As Integer = CInt(digits.Substring(Math.Max(0, digits.Length - 6))) \ 100
        Dim name As String = If(m.Success, m.Groups(2).Value, street)
        Dim sum As Integer = 0
        For Each c As Char In name
            sum = (sum * 31 + AscW(c)) Mod 9973
        Next
        Return ((sum + block) Mod 9999 + 1).ToString("0000")
    End Function

End Module
