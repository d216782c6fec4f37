' Stand-in for the dongle vendor's Aladdin.Hasp library, which is not served. No dongle can be
' present here, so every call answers that no key is found: SIGNAL reports no key, and every
' other service reports error -3 (a HASP with the given passwords was not found).
Namespace Aladdin.Hasp

    Public Enum HaspService
        SIGNAL = 1
        READ_HASP_ID = 6
        READ_ADDR = 3
        WRITE_ADDR = 4
        ENCODE = 60
        DECODE = 61
    End Enum

    Public Class HaspKey
        Public Shared Sub Hasp(ByVal service As HaspService, ByVal seedCode As Integer, ByVal port As Integer, ByVal password1 As Integer, ByVal password2 As Integer, ByRef p1 As Object, ByRef p2 As Object, ByRef p3 As Object, ByVal p4 As Object)
            If service = HaspService.SIGNAL Then
                p1 = 0
                p3 = 0
            Else
                p3 = -3
            End If
        End Sub
    End Class

End Namespace
