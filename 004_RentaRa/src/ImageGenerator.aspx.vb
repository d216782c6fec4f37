Imports System.Drawing.Drawing2D
Imports System.Drawing.Text
Imports System.Drawing
Imports System.Web.UI

Imports AlvoTor
Imports System.Web
Imports System.Web.SessionState
Imports System.Web.Security


''' <summary>
''' Serves a GIF barcode image for the text passed in the "imgtext" query string, with the image as
''' the whole response body.
''' </summary>
Public Class ImageGenerator
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Logger created per page instance; Page_Disposed releases it once the page object is
    ''' disposed.
    ''' </summary>
    Dim log As log4net.ILog = log4net.LogManager.GetLogger(GetType(ImageGenerator))


    Private Sub Page_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        log = Nothing
    End Sub

#Region "Weebview Code"

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        log.Debug("ImageGenerator Page - Me.Load")
        ' The response is produced by CreateBarcodeImage alone; GenerateBarcodeImage is not called
        ' here.
        CreateBarcodeImage()
    End Sub

    ''' <summary>
    ''' Draws the text in a barcode font and needs two Graphics objects, because a Bitmap has to
    ''' exist before text can be measured: a 1x1 bitmap gives a Graphics for measuring, then a
    ''' bitmap of the measured size is created and drawn on.
    ''' </summary>
    Private Sub GenerateBarcodeImage()
        Try
            Dim barcodeText As String
            Dim barcodeImage As Bitmap
            Dim barcodeHeight As Integer
            Dim barcodeWidth As Integer

            barcodeText = Request.QueryString("imgtext")

            If barcodeText.Trim.Length = 0 Then
                ' Blank or whitespace-only text is replaced with "RTS0", so an empty string never
                ' reaches MeasureString and there is always a non-zero size.
                barcodeText = "RTS0"
            End If

            ' Create image

            barcodeImage = New Bitmap(1, 1)
            barcodeWidth = 0
            barcodeHeight = 0

            Dim barcodeFont As New Font("Code128TT-Regular", 75, FontStyle.Regular, GraphicsUnit.Point)

            Dim g As Graphics = Graphics.FromImage(barcodeImage)

            ' MeasureString returns a Single and CInt rounds to the nearest integer, so a width of
            ' 312.6 gives a 313-pixel bitmap.
            barcodeWidth = CInt(g.MeasureString(barcodeText, barcodeFont).Width)
            barcodeHeight = CInt(g.MeasureString(barcodeText, barcodeFont).Height)
            barcodeImage = New Bitmap(barcodeImage, barcodeWidth, barcodeHeight)
            g = Graphics.FromImage(barcodeImage)

            With g
                .Clear(Color.White)
                .SmoothingMode = SmoothingMode.None
                .TextContrast = 0
                ' Single-bit rendering turns off anti-aliasing, so bar edges stay pure black on
                ' white instead of grey pixels.
                .TextRenderingHint = TextRenderingHint.SingleBitPerPixel
                .CompositingQuality = CompositingQuality.HighQuality
                .DrawString(barcodeText, barcodeFont, Brushes.Black, 0, 0)
                .Flush()
            End With

            ' The content type is set before Save writes the GIF bytes straight into the response
            ' stream.
            Response.ContentType = "image/gif"
            barcodeImage.Save(Response.OutputStream, System.Drawing.Imaging.ImageFormat.Gif)

        Catch ex As System.Exception
        End Try
    End Sub


    Private Sub CreateBarcodeImage()

        Dim barcode As CBarcode = Nothing

        Try
            log.Debug("Attempting to programmatically generate RTS barcode image")

            barcode = New CBarcode

            Dim value As String = Request.QueryString("imgtext")
            ' Using disposes the bitmap after it has been written, even when Save throws.
            Using barcodeImage As System.Drawing.Image = barcode.CreateCode128BarcodeImage(value)

                Response.ContentType = "image/gif"
                barcodeImage.Save(Response.OutputStream, System.Drawing.Imaging.ImageFormat.Gif)
            End Using

            log.Debug("No errors received while generating RTS barcode image")

        Catch ex As Exception
            ' Errors are logged and not rethrown, so the client may get an empty or partial
            ' response.
            log.Error("ImageGenerator.CreateBarcodeImage", ex)
        Finally
            barcode = Nothing
        End Try

    End Sub

#End Region

End Class
