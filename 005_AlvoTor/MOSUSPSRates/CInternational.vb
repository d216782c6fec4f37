''' <summary>
''' USPS international base rates, read from USPSIntlRates.xml, and the classes each country
''' offers, read from USPSIntlCountries.xml, in the directory given to the constructor.
''' ReadIntlCntyFile picks the country before the other members are asked.
''' </summary>
Public Class CInternational

    Private ReadOnly _xmlFileDir As String
    Private ReadOnly _rates As XElement
    Private _country As XElement = Nothing

    Public Sub New(ByVal xmlFileDir As String)
        _xmlFileDir = xmlFileDir
        _rates = RateFile.Load(xmlFileDir & "USPSIntlRates.xml")
    End Sub

    ''' <summary>
    ''' An unknown country code leaves no class available.
    ''' </summary>
    Public Sub ReadIntlCntyFile(ByVal countryCode As Integer)
        _country = RateFile.Load(_xmlFileDir & "USPSIntlCountries.xml").Elements("Country"). _
            FirstOrDefault(Function(c) CInt(c.@Code) = countryCode)
    End Sub

    Private Function Service(ByVal classID As Integer) As XElement
        If _country Is Nothing Then Return Nothing
        Return _country.Elements("Service").FirstOrDefault(Function(s) CInt(s.@ClassID) = classID)
    End Function

    Public Function ServiceAvailable(ByVal classID As Integer) As Boolean
        Return Service(classID) IsNot Nothing
    End Function

    Public Function RateGroup(ByVal classID As Integer) As Integer
        Dim svc As XElement = Service(classID)
        If svc Is Nothing Then Return 0
        Return CInt(svc.@RateGroup)
    End Function

    ''' <summary>
    ''' The class's weight limit to the country in ounces: -1 for no limit, 0 when the class is not
    ''' offered there.
    ''' </summary>
    Public Function MaximumWtLimit(ByVal classID As Integer) As Integer
        Dim svc As XElement = Service(classID)
        If svc Is Nothing Then Return 0
        If svc.@MaxWeightOzs Is Nothing Then Return -1
        Return CInt(svc.@MaxWeightOzs)
    End Function

    ''' <summary>
    ''' The rate of the class for the weight in the rate group; 0 when the class is not offered or
    ''' the parcel is over its limit. The user and extra do not change the rate.
    ''' </summary>
    Public Function GetBaseRate(ByVal classID As Integer, ByVal lbs As Integer, ByVal ozs As Decimal, _
                                ByVal rateGroup As Integer, ByVal user As String, ByVal extra As String) As Decimal
        Dim limit As Integer = MaximumWtLimit(classID)
        If limit = 0 OrElse (limit > 0 AndAlso lbs * 16 + ozs > limit) Then Return 0
        Return RateFile.FindRate(_rates, classID, lbs, ozs, "Group" & rateGroup.ToString())
    End Function

End Class
