Option Explicit On 
Option Strict On

Imports Aladdin.Hasp
Imports System
Imports System.Text

'**************************************************************************************************
''' <summary>
''' This class is designed to implement Aladdin's HASP security.
''' </summary>
Public Class CHASPSecurity
    ''' <summary>
    ''' The key type, read from the fourth digit of HASP address 5.
    ''' </summary>
    Public Enum PELTETIXSetting
        Mdice
        PostalConsultant
        Mdig2
        PostalManager
    End Enum
    ''' <summary>
    ''' Every call that takes passwords overwrites these two fields with the caller's values
    ''' before it reaches the dongle, so they hold only the most recent caller's passwords.
    ''' </summary>
    Private _password1 As Int32 = 0
    Private _password2 As Int32 = 0
    ''' <summary>
    ''' No method here assigns the seed code or port number, so every dongle call is made with
    ''' seed code 0 and port 0.
    ''' </summary>
    Private _seedCode As Int32 = 0
    Private _portNum As Int32 = 0
    ''' <summary>
    ''' The lookup table is shared by all instances and filled once, on the first error that
    ''' needs a message.
    ''' </summary>
    Private Shared hashTable As Hashtable = Nothing

    Private Function ReturnHASPError(ByVal err As Int32) As String
        ' The table is built lazily, so it costs nothing until a HASP call actually reports an
        ' error.
        If Nothing Is hashTable Then
            hashTable = New Hashtable
            hashTable.Add(-999, "invalid service")
            hashTable.Add(-121, "can NOT free DOS Memory")
            hashTable.Add(-120, "can NOT allocate DOS Memory")
            hashTable.Add(-112, "can NOT close the HASP Device Driver")
            hashTable.Add(-111, "can NOT read the HASP Device Driver")
            hashTable.Add(-110, "can NOT open the HASP Device Driver")
            hashTable.Add(-103, "HASP Device Driver error")
            hashTable.Add(-102, "can NOT close the HASP Device Driver")
            hashTable.Add(-101, "can NOT read the HASP Device Driver")
            hashTable.Add(-100, "can NOT open HASP Device Driver")
            hashTable.Add(-29, "a HASP was found but it is not a HASP4 Time")
            hashTable.Add(-28, "a HASP with specified passwords was not found")
            hashTable.Add(-27, "time out - unsuccessful write operation")
            hashTable.Add(-26, "invalid address - Address is not in 0 - 15")
            hashTable.Add(-25, "invalid hours")
            hashTable.Add(-24, "invalid minutes")
            hashTable.Add(-23, "invalid seconds")
            hashTable.Add(-22, "invalid year")
            hashTable.Add(-21, "invalid month")
            hashTable.Add(-20, "invalid day")
            hashTable.Add(-13, "driver version mismatch")
            hashTable.Add(-12, "invalid parameter")
            hashTable.Add(-11, "Terminal Server with SP3 was found")
            hashTable.Add(-10, "Terminal Server was found")
            hashTable.Add(-9, "buffer pointer is invalid")
            hashTable.Add(-8, "not a HASP4 plug")
            hashTable.Add(-7, "Encode/Decode data is too short")
            hashTable.Add(-6, "parallel port busy")
            hashTable.Add(-5, "unsuccessful Write operation")
            hashTable.Add(-4, "a HASP was found but it does not have a memory")
            hashTable.Add(-3, "a HASP with specified passwords was not found")
            hashTable.Add(-2, "address out of range")
            hashTable.Add(-1, "time out - unsuccessful Write operation")
            hashTable.Add(1, "IPX NetBIOS or TCP/IP have not been installed properly")
            hashTable.Add(2, "IPX TCP/IP: Communication error - Unable to get socket number")
            hashTable.Add(3, "IPX TCP/IP: Communication error")
            hashTable.Add(4, "no NetHASP License Manager was found")
            hashTable.Add(5, "can NOT open NetHASP License Manager address file")
            hashTable.Add(6, "can NOT close NetHASP License Manager address file")
            hashTable.Add(7, "IPX NetBIOS: Communication error - failed to send packet")
            hashTable.Add(8, "no answer from NetHASP License Manager")
            hashTable.Add(10, "service requested without LOGIN")
            hashTable.Add(11, "NetBIOS: Communication error - adapter error")
            hashTable.Add(15, "no active NetHASP Licence Manager was found")
            hashTable.Add(18, "can NOT perform LOGIN - SetServerByName failed")
            hashTable.Add(19, "NetHASP configuration file syntax error")
            hashTable.Add(20, "error handling NetHASP configuration file")
            hashTable.Add(21, "memory allocation error")
            hashTable.Add(22, "memory release error")
            hashTable.Add(23, "invalid NetHASP memory address")
            hashTable.Add(24, "invalid NetHASP service")
            hashTable.Add(25, "TCP/IP: failed to load WINSOCK.DLL")
            hashTable.Add(26, "TCP/IP: failed to unload WINSOCK.DLL")
            hashTable.Add(28, "TCP/IP: WINSOCK.DLL startup error")
            hashTable.Add(30, "TCP/IP: Failed to close socket. Please contact HASP Tech Support")
            hashTable.Add(33, "setProtocol service requested without performing LOGOUT")
            hashTable.Add(34, "Terminal Server with SP3 was found")
            hashTable.Add(40, "NetHASP services are not supported")
            hashTable.Add(129, "NetHASP key is not connected to the NetHASP Licence Manager")
            hashTable.Add(130, "Program Number is not in the Program List of the NetHASP memory")
            hashTable.Add(131, "error reading NetHASP memory")
            hashTable.Add(132, "error writing NetHASP memory")
            hashTable.Add(133, "number of stations exceeded")
            hashTable.Add(134, "number of activations exceeded")
            hashTable.Add(135, "LOGOUT called without LOGIN")
            hashTable.Add(136, "NetHASP Licence Manager is busy")
            hashTable.Add(137, "no space in NetHASP Log Table")
            hashTable.Add(138, "NetHASP Internal error")
            hashTable.Add(139, "NetHASP Licence Manager crashed and reactivated")
            hashTable.Add(140, "NetHASP Licence Manager does not support the station's network")
            hashTable.Add(141, "Invalid Service")
            hashTable.Add(142, "Invalid NetHASP Licence Manager name in configuration file")
            hashTable.Add(150, "Invalid NetHASP Licence Manager name in \'SetServerByName\'")
            hashTable.Add(151, "NetHASP Licence Manager with assigned name already exists")
            hashTable.Add(152, "Encryption has failed")
            hashTable.Add(153, "Decryption has failed")
            hashTable.Add(155, "NetHASP License Manager is too old")
        End If
        ' A code missing from the table yields Nothing, and the message that follows then ends
        ' right after its "HASP Error: " prefix.
        Return CStr(hashTable.Item(err))
    End Function

    '******************************************************************************************
    ''' <summary>
    ''' This method checks if a HASP key is present.  Returns TRUE if it is.
    ''' </summary>
    ''' <returns>Returns TRUE if present.</returns>
    Public Function CheckForHASP(ByVal PRIVARIAKey As String) As Boolean
        ' The authorization text is compared after trimming, so surrounding spaces are
        ' accepted. A mismatch throws before any dongle call is made.
        Dim hasp As Integer = 0, haspErr As Integer = 0
        ' The HASP call returns its outputs through these boxed Object arguments, so each
        ' result is unboxed from them after the call and not read from the Integer locals.
        Dim refHasp As Object = CType(hasp, Object)
        Dim refHaspErr As Object = CType(haspErr, Object)

        'Validate PRIVARIA authorization key
        If PRIVARIAKey.Trim <> "<AUTHORIZATION_KEY>" Then
            Throw New ApplicationException("Access is only available for PRIVARIA Authorized products!")
        End If

        Try
            ' The SIGNAL service only tests for presence, so no passwords are needed and zero
            ' is passed for both.
            HaspKey.Hasp(HaspService.SIGNAL, _seedCode, _portNum, 0, 0, refHasp, Nothing, refHaspErr, Nothing)
            hasp = CType(refHasp, Int32)
            haspErr = CType(refHaspErr, Int32)
            ' A driver or transport error is raised as an exception. False is returned only
            ' when the call succeeds and reports no key.
            If 0 <> haspErr Then
                Throw New ApplicationException("HASP Error: " & ReturnHASPError(haspErr))
            End If
            If 0 = hasp Then
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    '******************************************************************************************
    ''' <summary>
    ''' This returns the HASP unique machine identity that may used for product activation.
    ''' The key identity is returned as a string.
    ''' </summary>
    ''' <param name="returnAsHex">If set to TRUE, the key identity will be returned in Hex format.</param>
    ''' <param name="PRIVARIAKey">Authorized PRIVARIA code.</param>
    ''' <param name="PRIVARIAPass1">Authorized PRIVARIA password.</param>
    ''' <param name="PRIVARIAPass2">Authorized PRIVARIA password.</param>
    ''' <returns>The identity as a hex number or a decimal value string.</returns>
    ''' <remarks>Over time with continued reads through this call, the address contents of key 
    ''' addresses will change.  For this reason the return value is a string.  This value can then be subsequently
    ''' manipulated and encoded.</remarks>
    Public Function GetHASPIdenity(ByVal returnAsHex As Boolean, ByVal PRIVARIAKey As String, ByVal PRIVARIAPass1 As Int32, ByVal PRIVARIAPass2 As Int32) As String
        Dim addressLow As Integer = 0, addressHigh As Integer = 0, haspErr As Integer = 0
        Dim refAddressLow As Object = CType(addressLow, Object)
        Dim refAddressHigh As Object = CType(addressHigh, Object)
        Dim refHaspErr As Object = CType(haspErr, Object)
        Dim returnValue As Int32

        'Validate PRIVARIA authorization key
        If PRIVARIAKey.Trim <> "<AUTHORIZATION_KEY>" Then
            Throw New ApplicationException("Access is only available for PRIVARIA Authorized products!")
        End If

        Try
            ' The passwords are stored before the call so the same values reach the dongle and
            ' remain in the fields afterwards.
            _password1 = PRIVARIAPass1
            _password2 = PRIVARIAPass2
            HaspKey.Hasp(HaspService.READ_HASP_ID, _seedCode, _portNum, _password1, _password2, refAddressLow, refAddressHigh, refHaspErr, Nothing)
            haspErr = CType(refHaspErr, Int32)
            If 0 <> haspErr Then
                Throw New ApplicationException("HASP Error: " & ReturnHASPError(haspErr))
            End If
            addressLow = CType(refAddressLow, Int32)
            addressHigh = CType(refAddressHigh, Int32)
            ' The high word arrives as an unsigned 16-bit value. Mapping 8000-FFFF to a
            ' negative number keeps the next multiply inside Int32, where VB would otherwise
            ' raise an overflow. For example, high &H8001 becomes -&H7FFF, and times &H10000
            ' gives -&H7FFF0000.
            If &H7FFF < addressHigh Then addressHigh += -&H10000
            addressHigh *= &H10000

            If returnAsHex Then
                ' Adding the low word completes the 32-bit identity. High &H8001 with low
                ' &H1234 gives the Int32 bit pattern 80011234, so the hex form is "80011234"
                ' and the decimal form is negative.
                returnValue = CType(addressHigh + addressLow, Int32)
                Return returnValue.ToString("X")
            Else
                returnValue = CType(addressHigh + addressLow, Int32)
                Return returnValue.ToString("D")
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    '******************************************************************************************
    ''' <summary>
    ''' This reads an address value from a HASP key.
    ''' </summary>
    ''' <param name="address">Hex address value 0 - F.</param>
    ''' <param name="returnAsHex">TRUE returns results as 4 digit Hex, FALSE returns results as decimal.</param>
    ''' <param name="PRIVARIAKey">Authorized PRIVARIA key.</param>
    ''' <param name="PRIVARIAPass1">Authorized PRIVARIA password.</param>
    ''' <param name="PRIVARIAPass2">Authorized PRIVARIA password.</param>
    ''' <returns>An address value in String format.</returns>
    Public Function ReadHASPAddr(ByVal address As Integer, ByVal returnAsHex As Boolean, ByVal PRIVARIAKey As String, ByVal PRIVARIAPass1 As Int32, ByVal PRIVARIAPass2 As Int32) As String
        Dim dataValue As Integer = 0, addressLow As Integer = 0, addressHigh As Integer = 0
        Dim haspErr As Integer = 0, hexValue As String = ""
        Dim refAddress As Object = CType(address, Object)
        Dim refDataValue As Object = CType(dataValue, Object)
        Dim refHaspErr As Object = CType(haspErr, Object)

        'Validate PRIVARIA authorization key
        If PRIVARIAKey.Trim <> "<AUTHORIZATION_KEY>" Then
            Throw New ApplicationException("Access is only available for PRIVARIA Authorized products!")
        End If

        Try
            _password1 = PRIVARIAPass1
            _password2 = PRIVARIAPass2
            ' READ_ADDR takes the cell address in the fifth argument and returns the cell's
            ' contents in the sixth.
            HaspKey.Hasp(HaspService.READ_ADDR, _seedCode, _portNum, _password1, _password2, refAddress, refDataValue, refHaspErr, Nothing)
            haspErr = CType(refHaspErr, Int32)
            If 0 <> haspErr Then
                Throw New Exception("HASP Error: " & ReturnHASPError(haspErr))
            End If
            addressLow = CType(refAddress, Int32) ' low int32
            ' Only the contents are formatted. The address slot is read back but not used in
            ' the result.
            addressHigh = CType(refDataValue, Int32) ' high int32
            If returnAsHex Then
                ' PadLeft gives at least four digits, so 1A becomes "001A". Negative or larger
                ' values come back longer than four digits.
                hexValue = Hex(addressHigh)
                Return hexValue.PadLeft(4, CType("0", Char))
            Else
                ' Str puts a leading space before non-negative numbers, so 42 is returned as "
                ' 42".
                Return Str(addressHigh)
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    '******************************************************************************************
    ''' <summary>
    ''' This writes a value to a HASP address holder.
    ''' </summary>
    ''' <param name="address">Hex address value 0 - F.</param>
    ''' <param name="dataValue">Value stored in the address.</param>
    ''' <param name="valueAsHex">TRUE stores the value as a HEX value, FALSE stores it as a decimal value.</param>
    ''' <param name="PRIVARIAKey">Authorized PRIVARIA key.</param>
    ''' <param name="PRIVARIAPass1">Authorized PRIVARIA password.</param>
    ''' <param name="PRIVARIAPass2">Authorized PRIVARIA password.</param>
    ''' <returns>Value stored.</returns>
    Public Function WriteHASPAddr(ByVal address As Integer, ByVal dataValue As String, ByVal valueAsHex As Boolean, ByVal PRIVARIAKey As String, ByVal PRIVARIAPass1 As Int32, ByVal PRIVARIAPass2 As Int32) As String
        Dim addressData As Integer = 0, haspErr As Integer = 0
        Dim refAddress As Object
        Dim refAddressData As Object
        Dim refHaspErr As Object

        'Validate PRIVARIA authorization key
        If PRIVARIAKey.Trim <> "<AUTHORIZATION_KEY>" Then
            Throw New ApplicationException("Access is only available for PRIVARIA Authorized products!")
        End If

        addressData = 0
        haspErr = 0
        _password1 = PRIVARIAPass1
        _password2 = PRIVARIAPass2
        ' The value is parsed before the Try. Text that is not a number throws
        ' FormatException, and a number outside -32768 to 32767 throws OverflowException, both
        ' before the dongle is touched. In hex mode ToInt16 reads the text as two's
        ' complement, so "FFFF" stores -1.
        If valueAsHex Then
            addressData = Convert.ToInt16(dataValue.Trim, 16)
        Else
            addressData = Convert.ToInt16(dataValue.Trim)
        End If
        refAddress = CType(address, Object)
        refAddressData = CType(addressData, Object)
        refHaspErr = CType(haspErr, Object)
        Try
            HaspKey.Hasp(HaspService.WRITE_ADDR, _seedCode, _portNum, _password1, _password2, refAddress, refAddressData, refHaspErr, haspErr)
            haspErr = CType(refHaspErr, Int32)
            If 0 <> haspErr Then
                Throw New Exception("HASP Error: " & ReturnHASPError(haspErr))
            Else
                ' The text returned is the data argument as it stands after the call. For the
                ' hex input "FFFF" that is "-1", not the original text.
                Return Convert.ToString(refAddressData)
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    '******************************************************************************************
    ''' <summary>
    ''' This encodes data for storing in the HASP key.
    ''' </summary>
    ''' <param name="data">String value to be encoded.</param>
    ''' <param name="PRIVARIAKey">Authorized PRIVARIA key.</param>
    ''' <param name="PRIVARIAPass1">Authorized PRIVARIA password.</param>
    ''' <param name="PRIVARIAPass2">Authorized PRIVARIA password.</param>
    ''' <returns>Encoded String of data.</returns>
    ''' <remarks>Recommended that the data to be encode use only the [a - z] and [0 - 9] characters.</remarks>
    Public Function EncodeHASPData(ByVal data As String, ByVal PRIVARIAKey As String, ByVal PRIVARIAPass1 As Int32, ByVal PRIVARIAPass2 As Int32) As String
        Dim dataLength As Integer = 0, haspErr As Integer = 0
        Dim refDataLength As Object
        Dim refHaspErr As Object
        Dim encodeByte() As Byte
        Dim charCount As Int32
        Dim enCode As String
        Dim newEnCode As String

        'Validate PRIVARIA authorization key
        If PRIVARIAKey.Trim <> "<AUTHORIZATION_KEY>" Then
            Throw New ApplicationException("Access is only available for PRIVARIA Authorized products!")
        End If

        ' Length is taken after trimming, so leading and trailing spaces are never encoded.
        dataLength = data.Trim.Length

        ' The driver rejects encode data that is too short (code -7). Eight "^" are appended
        ' whenever the trimmed text is under 8 characters, so "ab12" becomes "ab12^^^^^^^^",
        ' which is 12 characters.
        If 8 > dataLength Then
            data = data.Trim & "^^^^^^^^"
            dataLength = data.Trim.Length
        End If

        Try
            ' The buffer is sized by character count. That only fits when each character takes
            ' a single byte in the system code page, which is why the remarks recommend a-z
            ' and 0-9.
            ReDim encodeByte(dataLength - 1)
            Encoding.Default.GetBytes(data.Trim, 0, dataLength, encodeByte, 0)
            refDataLength = CType(dataLength, Object)
            refHaspErr = CType(haspErr, Object)
            _password1 = PRIVARIAPass1
            _password2 = PRIVARIAPass2
            ' ENCODE works in place on encodeByte, so the same array holds the encoded bytes
            ' afterwards.
            HaspKey.Hasp(HaspService.ENCODE, _seedCode, _portNum, _password1, _password2, Nothing, refDataLength, refHaspErr, encodeByte)
            haspErr = CType(refHaspErr, Int32)
            If 0 <> haspErr Then
                Throw New ApplicationException("HASP Error: Encode Data failed -" & ReturnHASPError(haspErr))
            End If
            charCount = 0
            enCode = ""
            newEnCode = ""
            enCode = Encoding.Default.GetString(encodeByte)
            For charCount = 0 To enCode.Length - 1
                ' Each encoded byte becomes exactly two hex digits, so 0A stays "0A". The
                ' output is twice the byte count, which means a padded input always yields at
                ' least 16 digits.
                newEnCode &= Right("00" & Hex(Asc(enCode.Substring(charCount, 1))), 2)
            Next
            Return newEnCode
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    '******************************************************************************************
    ''' <summary>
    ''' This decodes data that has been encoded using the HASP key.
    ''' </summary>
    ''' <param name="data">String value to be decoded.</param>
    ''' <param name="PRIVARIAKey">Authorized PRIVARIA key.</param>
    ''' <param name="PRIVARIAPass1">Authorized PRIVARIA password.</param>
    ''' <param name="PRIVARIAPass2">Authorized PRIVARIA password.</param>
    ''' <returns>Decoded String of data.</returns>
    Public Function DecodeHASPData(ByVal data As String, ByVal PRIVARIAKey As String, ByVal PRIVARIAPass1 As Int32, ByVal PRIVARIAPass2 As Int32) As String
        Dim dataLength As Integer = 0, haspErr As Integer = 0
        Dim preDecode As String
        Dim charCount As Int32
        Dim decodeNum As Integer
        Dim decodeByte() As Byte
        Dim refDataLength As Object
        Dim refHaspErr As Object
        Dim breakText As String

        'Validate PRIVARIA authorization key
        If PRIVARIAKey.Trim <> "<AUTHORIZATION_KEY>" Then
            Throw New ApplicationException("Access is only available for PRIVARIA Authorized products!")
        End If

        dataLength = data.Trim.Length
        ' assume we get 2 chars from the data, one converted byte
        haspErr = 0

        preDecode = ""
        charCount = 0
        decodeNum = 0
        breakText = ""
        'convert the hex data into bytes (1 byte <--obtained from-- 2 chars)
        If dataLength < 8 Then
            Throw New Exception("HASP Error: Invalid data length!")
        Else
            decodeNum = 0
            For charCount = 1 To CInt(data.Trim.Length / 2)
                preDecode &= CStr(Chr(CInt(CLng("&H" & data.Trim.Substring(decodeNum, 2)))))
                decodeNum += 2
            Next
            dataLength = preDecode.Length
        End If
        Try
            ReDim decodeByte(dataLength - 1)
            ' The same one-byte-per-character assumption as in encoding applies. The bytes
            ' must match what EncodeHASPData produced, or the decode result differs.
            Encoding.Default.GetBytes(preDecode, 0, dataLength, decodeByte, 0)
            refDataLength = DirectCast(dataLength, Object)
            refHaspErr = DirectCast(haspErr, Object)
            _password1 = PRIVARIAPass1
            _password2 = PRIVARIAPass2
            ' DECODE works in place on decodeByte and reverses the encoding done with the same
            ' passwords.
            HaspKey.Hasp(HaspService.DECODE, _seedCode, _portNum, _password1, _password2, Nothing, refDataLength, refHaspErr, decodeByte)
            haspErr = CType(refHaspErr, Int32)
            If 0 <> haspErr Then
                Throw New ApplicationException("HASP Error: Decode Data failed -" & ReturnHASPError(haspErr))
            End If
            preDecode = ""
            preDecode = Encoding.Default.GetString(decodeByte)
            ' Every "^" is removed, not only the padding. Text that contained "^" before
            ' encoding will not come back unchanged.
            breakText = Replace(preDecode.Trim, "^", "")
            Return breakText.Trim
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    '******************************************************************************************
    ''' <summary>
    ''' This encodes the input string into a data value that can be successfully decoded
    ''' by the DeCodeFromHex() method.
    ''' </summary>
    ''' <returns>This returns the encoded string.</returns>
    ''' <remarks>It is recommended to only used [A - Z] and [0 - 9] characters.</remarks>
    Public Function EncodeToHex(ByVal Data As String) As String
        Dim Start As String = ""
        Dim WorkStr As String = ""
        Dim ConvertToHex As String = ""
        Dim Name As String = ""
        Dim InStr As Long

        Try
            ' The input is upper-cased first, so decoding returns "AB" for an input of "ab".
            Start = UCase(Data)
            For InStr = 1 To Len(Start)
                ' Each character code is shifted up by one before hex conversion. "AB1"
                ' becomes "BC2" and then "424332".
                WorkStr = CStr((Asc(Mid(Start, CInt(InStr), 1)) + 1))
                ConvertToHex = ConvertToHex & Chr(CInt(WorkStr))
            Next

            For InStr = 1 To Len(ConvertToHex)
                ' Only the last two hex digits of each code are kept, so each character
                ' contributes exactly two digits.
                Name = Name & (Right("00" & Trim(Hex(Asc(Mid(ConvertToHex, CInt(InStr), 1)))), 2))
            Next

            Return Name
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    '******************************************************************************************
    ''' <summary>
    ''' This decodes a string previously encoded using the EncodeToHex() method.
    ''' </summary>
    ''' <returns>A decoded string is returned.</returns>
    Public Function DeCodeFromHex(ByVal Data As String) As String
        Dim DeCode As String = ""
        Dim Name As String = ""
        Dim returnString As String = ""
        Dim strText As String = ""
        Dim theText As String = ""
        Dim WorkStr As String = ""
        Dim InStr As Long
        Dim Loop2 As Long

        Try
            DeCode = Data.Trim
            InStr = 1
            ' This reverses EncodeToHex. Each pair of hex digits gives one character, and then
            ' every code is shifted down by one, so "424332" returns "AB1".
            For Loop2 = 1 To CLng(Len(DeCode) / 2)
                strText = strText & Chr(CInt(CLng("&H" & Mid(Trim(DeCode), CInt(InStr), 2))))
                InStr = InStr + 2
            Next
            theText = strText

            For Loop2 = 1 To Len(theText)
                WorkStr = CStr((Asc(Mid(theText, CInt(Loop2), 1)) - 1))
                returnString = returnString & Chr(CInt(WorkStr))
            Next

            theText = returnString
            Name = Mid(theText.Trim, 1)
            ' The result is trimmed, so spaces at either end of the original text are lost.
            Return Name.Trim
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    '******************************************************************************************
    ''' <summary>
    '''This converts a hex character string into a viewable string.
    ''' </summary>
    ''' <returns>Returns the string in a character format.</returns>
    ''' <remarks>For example, let data = '41' This would be convert to 'A'.</remarks>
    Public Function ConvertHexToCharacter(ByVal data As String) As String
        Dim intData As Int64
        Dim result As String

        ' Non-hex text throws FormatException.
        intData = Convert.ToInt32(data.Trim, 16)
        result = Chr(CInt(intData))
        Return result
    End Function

    '******************************************************************************************
    ''' <summary>
    ''' This converts a hex character string into an Int 64 data value.
    ''' </summary>
    ''' <returns>Returns the data as an Int64 value.</returns>
    ''' <remarks>For example, let data = 'FFFF'. This would be converted to 65535.</remarks>
    Public Function ConvertHexToLong(ByVal data As String) As Int64
        Dim longData As Int64

        ' The value is parsed as Int32 before widening, so only up to eight hex digits are
        ' accepted, and "FFFFFFFF" returns -1 rather than 4294967295.
        longData = Convert.ToInt32(data.Trim, 16)
        Return longData
    End Function
End Class
'**************************************************************************************************
