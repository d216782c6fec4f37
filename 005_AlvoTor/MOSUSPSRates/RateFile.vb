Imports System.Globalization
Imports System.IO

''' <summary>
''' Reads the USPS rate files of this library. A file's name is joined to the directory as it
''' stands, so the directory ends with a separator (or is empty for the working directory).
''' </summary>
Friend Module RateFile

    Friend Function Load(ByVal fileName As String) As XElement
        Using reader As New StreamReader(fileName)
            Return XElement.Load(reader)
        End Using
    End Function

    ''' <summary>
    ''' A Class with Unit "oz" counts the weight in ounces, part ounces rounding up; Unit "lb"
    ''' counts whole pounds, any ounce rounding up to the next pound. The first Rate whose Weight
    ''' is at or above the parcel's gives the price: its Price for every zone or group, else the
    ''' named column. A class not in the file, a missing column or a parcel heavier than the last
    ''' Rate gives 0: no rate.
    ''' </summary>
    Friend Function FindRate(ByVal rates As XElement, ByVal classID As Integer, ByVal lbs As Integer, _
                             ByVal ozs As Decimal, ByVal column As String) As Decimal
        Dim cls As XElement = rates.Elements("Class").FirstOrDefault(Function(c) CInt(c.@ID) = classID)
        If cls Is Nothing Then Return 0

        Dim weight As Decimal
        If cls.@Unit = "oz" Then
            weight = Math.Ceiling(lbs * 16 + ozs)
        Else
            weight = lbs + If(ozs > 0, 1, 0)
        End If

        For Each rate As XElement In cls.Elements("Rate")
            If Decimal.Parse(rate.@Weight, CultureInfo.InvariantCulture) >= weight Then
                Dim price As XAttribute = If(rate.Attribute("Price"), rate.Attribute(column))
                If price Is Nothing Then Return 0
                Return Decimal.Parse(price.Value, CultureInfo.InvariantCulture)
            End If
        Next
        Return 0
    End Function

    Friend Function Fee(ByVal rates As XElement, ByVal name As String) As Decimal
        Return Decimal.Parse(rates.Element("Fees").Attribute(name).Value, CultureInfo.InvariantCulture)
    End Function

End Module
