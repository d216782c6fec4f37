' Stand-in for GenCode128, the outside Code 128 drawing library, which is not served. ZXing.Net
' (NuGet) encodes the text as Code 128 modules; this draws them as black bars, barWeight pixels a
' module, with a 10-module quiet zone on each side when asked.
Imports System.Drawing

Public NotInheritable Class Code128Rendering

    Private Sub New()
    End Sub

    Public Shared Function MakeBarcodeImage(ByVal InputData As String, ByVal BarWeight As Integer, ByVal AddQuietZone As Boolean) As Image
        Dim modules As Boolean() = New ZXing.OneD.Code128Writer().encode(InputData)
        Dim quiet As Integer = If(AddQuietZone, 10, 0)
        Dim width As Integer = (modules.Length + 2 * quiet) * BarWeight
        Dim height As Integer = Math.Max(40 * BarWeight, width \ 5)

        Dim bmp As New Bitmap(width, height)
        Using g As Graphics = Graphics.FromImage(bmp)
            g.Clear(Color.White)
            For i As Integer = 0 To modules.Length - 1
                If modules(i) Then g.FillRectangle(Brushes.Black, (quiet + i) * BarWeight, 0, BarWeight, height)
            Next
        End Using
        Return bmp
    End Function

End Class
