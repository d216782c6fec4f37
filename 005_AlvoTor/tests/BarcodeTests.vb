Imports System.Drawing
Imports Xunit

Public Class BarcodeTests

    <Fact>
    Public Sub FormatBarCodeAddsStartStopAndMod103Check()
        Dim bc As New CBarcode()
        ' 104 + 33 = 137, 137 Mod 103 = 34, written as Chr(34 + 32).
        Assert.Equal(Chr(162) & "A" & Chr(66) & Chr(164), bc.FormatBarCode("A"))
        ' A space is written as Chr(174) and adds nothing to the sum (check 56).
        Assert.Equal(Chr(162) & "RTS" & Chr(174) & "12345" & Chr(88) & Chr(164), bc.FormatBarCode("RTS 12345"))
        ' Check 0 is written as Chr(174), checks 94 to 102 as the value plus 71.
        Assert.Equal(Chr(162) & "RTS1063" & Chr(174) & Chr(164), bc.FormatBarCode("RTS1063"))
        Assert.Equal(Chr(162) & "RTS1008" & Chr(173) & Chr(164), bc.FormatBarCode("RTS1008"))
    End Sub

    <Fact>
    Public Sub Code128ImageDecodesBackToTheText()
        Dim img As Image = New CBarcode().CreateCode128BarcodeImage("RTS-000123")
        Assert.NotNull(img)
        Dim reader As New ZXing.BarcodeReader()
        reader.Options.PossibleFormats = New List(Of ZXing.BarcodeFormat) From {ZXing.BarcodeFormat.CODE_128}
        Dim result As ZXing.Result = reader.Decode(CType(img, Bitmap))
        Assert.NotNull(result)
        Assert.Equal("RTS-000123", result.Text)
    End Sub
End Class
