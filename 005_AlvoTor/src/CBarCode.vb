' Produces Code 128 barcodes either as an image drawn by GenCode128 or as a barcode-font string
' made of a start character, the data with spaces remapped, a modulo-103 check character and a
' stop character. FormatBarCode gets the check value from Mod103CheckDigit.
Imports log4net
Imports GenCode128
Imports System.Drawing


Public Class CBarcode
    Dim log As ILog = LogManager.GetLogger(GetType(CBarcode))

    ''' <summary>
    ''' Any rendering error is logged and yields Nothing.
    ''' </summary>
    Public Function CreateCode128BarcodeImage(ByVal imageText As String) As Image
        Try
            log.Debug("Calling class method to draw barcode image based on text: " & imageText)
            Return Code128Rendering.MakeBarcodeImage(imageText, 2, True)
        Catch ex As Exception
            log.Error("CBarcode.CreateCode128BarcodeImage", ex)
            Return Nothing
        End Try

    End Function

    Public Function FormatBarCode(ByVal lsByteString As String) As String
        Dim lsMatrixOut As String = String.Empty
        Dim lStartSym As String = Chr(162)
        Dim symType As String = "h"
        ' The "h" prefix (code 104) seeds the sum, so "AB" gives 104 + 33×1 + 34×2 = 205, which
        ' mod 103 is 102 and maps to Chr(173).
        Dim checkdigit As String = Mod103CheckDigit(symType & lsByteString)
        If (checkdigit = 0) Then
            checkdigit = Chr(174)
        ElseIf (checkdigit <= 93) Then
            checkdigit = Chr(checkdigit + 32)
        ElseIf (checkdigit >= 94 And checkdigit <= 102) Then
            checkdigit = Chr(checkdigit + 71)
        End If
        Dim i As Integer


        ' Spaces become Chr(174), the same character used for a check value of 0.
        For i = 1 To Len(lsByteString)
            Dim charCode As Byte = Asc(Mid(lsByteString, i, 1))
            If (charCode = 32) Then
                lsMatrixOut += Chr(174)
            Else
                lsMatrixOut += Chr(charCode)
            End If
        Next
        Return lStartSym & lsMatrixOut & checkdigit & Chr(164)
    End Function

    Private Function Mod103CheckDigit(ByVal lsByteString As String) As Byte
        Dim bcs As Long
        Dim lLen As Integer
        lLen = Len(lsByteString)
        bcs = Asc(Left(lsByteString, 1))
        Dim i As Integer
        ' Each character is weighted by its position in the data, spaces add nothing, and codes
        ' outside 33–126 are skipped.
        For i = 2 To lLen
            If (Asc(Mid(lsByteString, i, 1)) = 32) Then
                bcs = bcs + ((0 + 0) * (i - 1))
            ElseIf (Asc(Mid(lsByteString, i, 1)) > 32 And Asc(Mid(lsByteString, i, 1)) <= 126) Then
                bcs = bcs + ((Asc(Mid(lsByteString, i, 1)) - 32) * (i - 1))
            End If
        Next
        Mod103CheckDigit = bcs Mod 103

    End Function


End Class
