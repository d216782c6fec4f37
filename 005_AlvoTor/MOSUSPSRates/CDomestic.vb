''' <summary>
''' USPS domestic base rates and extra-service fees, read from USPSDomestic.xml in the directory
''' given to the constructor.
''' </summary>
Public Class CDomestic

    Private ReadOnly _rates As XElement

    Public Sub New(ByVal xmlFileDir As String)
        _rates = RateFile.Load(xmlFileDir & "USPSDomestic.xml")
    End Sub

    ''' <summary>
    ''' The rate of the class for the weight in the zone; 0 when there is none. The user, the
    ''' 3-digit ZIPs and extra are taken for the caller's form and do not change the rate.
    ''' </summary>
    Public Function GetBaseRate(ByVal classID As Integer, ByVal lbs As Integer, ByVal ozs As Decimal, _
                                ByVal user As String, ByVal fromZip3 As Integer, ByVal toZip3 As Integer, _
                                ByVal zone As Integer, ByVal extra As String) As Decimal
        Return RateFile.FindRate(_rates, classID, lbs, ozs, "Zone" & zone.ToString())
    End Function

    Public Function CertifiedMailFee() As Decimal
        Return RateFile.Fee(_rates, "CertifiedMail")
    End Function

    Public Function ReturnReceiptFee(ByVal electronic As Boolean) As Decimal
        Return RateFile.Fee(_rates, If(electronic, "ElectronicReturnReceipt", "ReturnReceipt"))
    End Function

    Public Function RestrictedDeliveryFee() As Decimal
        Return RateFile.Fee(_rates, "RestrictedDelivery")
    End Function

End Class
