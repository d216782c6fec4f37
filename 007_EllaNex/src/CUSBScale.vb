Imports System.Runtime.InteropServices
Imports Microsoft.Win32.SafeHandles

<ComClass(CUSBScale.ClassId, CUSBScale.InterfaceId, CUSBScale.EventsId)> Public Class CUSBScale

#Region "COM GUIDs"
    ''' <summary>
    ''' These three GUIDs identify the class, its interface and its events to COM clients. Changing
    ''' any of them breaks callers bound to the registered values.
    ''' </summary>
    Public Const ClassId As String = "73e544e9-4609-41b6-9060-b22aedd3ebcc"
    Public Const InterfaceId As String = "a6d297ef-f40d-4e3f-a981-16a3b5e3239a"
    Public Const EventsId As String = "3225738b-a6d6-4384-9927-c1ee329f6d4e"
#End Region

    ''' <summary>
    ''' This one field is reused for every device in the loop and is closed at the end of each pass,
    ''' so it never holds more than one open handle.
    ''' </summary>
    Private HidHandle As SafeFileHandle
    Private DeviceAttributes As HIDD_ATTRIBUTES
    Private myDeviceDetected As Boolean = False

    Public Sub New()
        MyBase.New()
    End Sub

#Region " HID API Declarations "
    ' SetupDiCreateDeviceInfoList DeviceInfoSetFlags
    Private Const DIGCF_PRESENT As Integer = 2
    Private Const DIGCF_DEVICEINTERFACE As Integer = &H10
    ' CreateFile dwShareMode
    Private Const FILE_SHARE_READ As Integer = &H1
    Private Const FILE_SHARE_WRITE As Integer = &H2
    ' CreateFile dwDesiredAccess
    Private Const GENERIC_READ As UInt32 = CType(&H80000000UL, UInt32)
    Private Const GENERIC_WRITE As Int32 = &H40000000
    Private Const INVALID_HANDLE_VALUE As Integer = -1
    ' CreateFile dwCreationDisposition
    Private Const OPEN_EXISTING As Integer = 3
    ' Returns a HANDLE.
    <DllImport("kernel32.dll", SetLastError:=True, CharSet:=CharSet.Auto)> _
    Friend Shared Function CreateFile( _
    ByVal lpFileName As String, _
    ByVal dwDesiredAccess As UInteger, _
    ByVal dwShareMode As Integer, _
    ByVal lpSecurityAttributes As IntPtr, _
    ByVal dwCreationDisposition As Integer, _
    ByVal dwFlagsAndAttributes As Integer, _
    ByVal hTemplateFile As Integer) _
    As SafeFileHandle
    End Function
    <DllImport("hid.dll", SetLastError:=True)> _
Friend Shared Function HidD_GetAttributes( _
    ByVal HidDeviceObject As SafeFileHandle, _
    ByRef Attributes As HIDD_ATTRIBUTES) _
    As Boolean
    End Function
    <DllImport("hid.dll", SetLastError:=True)> _
Friend Shared Sub HidD_GetHidGuid( _
    ByRef HidGuid As Guid)
    End Sub
    <DllImport("hid.dll", SetLastError:=True)> _
    Friend Shared Function HidD_GetSerialNumberString( _
        ByVal HidDeviceObject As SafeFileHandle, _
        ByVal StringBuffer As Byte(), _
        ByVal StringBufferLength As Integer) _
        As Boolean
    End Function
    <DllImport("setupapi.dll", SetLastError:=True)> _
        Friend Shared Function SetupDiDestroyDeviceInfoList( _
        ByVal DeviceInfoSet As IntPtr) _
        As Integer
    End Function
    <DllImport("setupapi.dll", SetLastError:=True)> _
    Friend Shared Function SetupDiEnumDeviceInterfaces( _
    ByVal DeviceInfoSet As IntPtr, _
    ByVal DeviceInfoData As IntPtr, _
    ByRef InterfaceClassGuid As System.Guid, _
    ByVal MemberIndex As Integer, _
    ByRef DeviceInterfaceData As SP_DEVICE_INTERFACE_DATA) _
    As Boolean
    End Function

    <DllImport("setupapi.dll", _
   CharSet:=CharSet.Auto, SetLastError:=True)> _
   Friend Shared Function SetupDiGetClassDevs( _
   ByRef ClassGuid As System.Guid, _
   ByVal Enumerator As IntPtr, _
   ByVal hwndParent As IntPtr, _
   ByVal Flags As Integer) _
   As IntPtr
    End Function
    <DllImport("setupapi.dll", _
       CharSet:=CharSet.Auto, SetLastError:=True)> _
       Friend Shared Function SetupDiGetDeviceInterfaceDetail( _
       ByVal DeviceInfoSet As IntPtr, _
       ByRef DeviceInterfaceData As SP_DEVICE_INTERFACE_DATA, _
       ByVal DeviceInterfaceDetailData As IntPtr, _
       ByVal DeviceInterfaceDetailDataSize As Integer, _
       ByRef RequiredSize As Integer, _
       ByVal DeviceInfoData As IntPtr) _
       As Boolean
    End Function
#End Region
#Region "Declares"
    'Hardware Descriptor type for Mettler-Toledo HID Point of Sale peripherals.
    Private Enum HidPosTypeEnum
        'This hardware is not a Mettler-Toledo HID Point of Sale Scale.
        NOT_HID_POS_SCALE
        'Productive Business DLP, Mega-5000C, Mega-6000C, C/CK/CKW/CKL/CU/CX/CXL, M//MK/MKW, D/DK/DKH-100/R, SCK-1-10B, FM1-90, Mec1-103-1, DE-55IS-A/B/N, TM, TM-1/2, OEM-1/2 T/2 J, OEM-5/6 
        PB_MEGA_SCALE
        'ICS-422, XRS-40, MS-20, PS-20, PS-25, ID-20, PSM-10, XS-25, Verifier, XRS-10, XRSF-10, ID-20A, SICS, SICS Ver, Junior XRS-5, XRS - 10, XRSF - 10
        MT_HID_POS_SCALE
        'ID-30, MI-32, MI - 32, MI - 33, OEM 7358, IC - 35
        MT_HID_POS_SCALE_CONFIGURABLE
        'ID - 40, Acculab-100, MJ5-10
        MT_POS_SCALE_EXPAND_WEIGHT
        'ID-60, ID-60H/IND-25, Smartscale-Font-Configurable
        MT_POS_SCALE_IBP_PROTOCOL
    End Enum
    'From Windows DDK hidpi.h
    Public Structure HIDD_ATTRIBUTES
        ''' <summary>
        ''' Field order and widths must match the native HIDD_ATTRIBUTES layout. Marshal.SizeOf
        ''' gives 12 (4 + 3 × 2, padded to 4-byte alignment), and Size must carry that value before
        ''' HidD_GetAttributes is called.
        ''' </summary>
        Friend Size As Integer
        Friend VendorID As UInt16
        Friend ProductID As UInt16
        Friend VersionNumber As UInt16
    End Structure
    <StructLayout(LayoutKind.Sequential)> _
    Public Structure SP_DEVICE_INTERFACE_DATA
        ''' <summary>
        ''' Must be set to Marshal.SizeOf of this structure before enumerating: 28 in a 32-bit
        ''' process, 32 in a 64-bit one because of the pointer field and its alignment.
        ''' </summary>
        Friend cbSize As Integer
        Friend InterfaceClassGuid As System.Guid
        Friend Flags As Integer
        Friend Reserved As IntPtr
    End Structure

#End Region

#Region "Mettler-Toledo hardware identifiers"
    ' Mettler Toledo Computer Interface Plug-in
    ' (v)ID = 3768
    Private Const MT_Vid As UShort = &HEB8
    ' (p)ID  0xF000 - f007 pos scale band
    Private Const MT_HidPosPidMin As UShort = &HF000
    Private Const MT_HidPosPidMax As UShort = &HF007
    Private Const MT_HidPosDimPid As UShort = &HF008
    Private Const MT_HidPosDimPidMin As UShort = &HF008
    Private Const MT_HidPosDimPidMax As UShort = &HF008
    Private Const MT_HidPosConfigurable As UShort = &H224
    Private Const MT_HidPosExpandWeight As UShort = &H228
    Private Const MT_HidPosIPBProtocol As UShort = &H230
    ' Productive Business DLP, Mega-5000C, Mega-6000C, C/CK/CKW/CKL/CU/CX/CXL, M//MK/MKW, D/DK/DKH-100/R, SCK-1-10B, FM1-90, Mec1-103-1, DE-55IS-A/B/N, TM, TM-1/2, OEM-1/2 T/2 J, OEM-5/6
    ' (v)ID = 3471
    Private Const PB_Vid As UShort = &HD8F
#End Region

#Region "Retrieve Mettler-Toledo  scale Serial number"
    ''' <summary>
    ''' Errors are logged rather than thrown, so COM callers always get a string back. When no scale
    ''' is found or readable, that string is empty.
    ''' </summary>
    Public Function GetMettlerScaleSerialNumber() As String
        'GET the serial number.
        'Returns HID Serial number or an empty string if it was unable to locate the scale.
        Dim HidGuid As System.Guid = System.Guid.Empty
        Dim devicePathName() As String
        Dim Ret As Boolean = False
        Dim Index As Integer = 0
        ' Holds up to 128 paths, indexed by enumeration order. A 129th interface makes
        ' FindDeviceFromGuid throw, and the exception is logged below. Slots never filled stay
        ' Nothing and are skipped by the IsInvalid check.
        devicePathName = New String(127) {}
        Dim ScaleSerialNumber As String = ""


        Try
            ' The HidD_GetHidGuid routine returns the device interface GUID for HIDClass devices.

            HidD_GetHidGuid(HidGuid)

            'Fills an array of strings with the device pathnames of all attached HIDs that match HIDD_ATTRIBUTES
            Ret = FindDeviceFromGuid(HidGuid, devicePathName)

            ' Search for a Mettler-Toledo POS Hid device.
            If Ret Then
                ' Every slot is visited, not just the first match. A later matching scale
                ' overwrites the serial, and one whose serial read fails resets it to an empty
                ' string.
                For Index = 0 To devicePathName.Length - 1
                    ' ----------------------------------------------------------------------------------------
                    'Open a handle to this device for serial number
                    HidHandle = CreateFile(devicePathName(Index), 0, FILE_SHARE_READ Or FILE_SHARE_WRITE, System.IntPtr.Zero, OPEN_EXISTING, 0, 0)

                    ' The handle was opened with access 0 (no read or write rights) plus shared
                    ' read/write. The attribute and serial queries need no more, so a scale
                    ' already held open by another program can still be queried.
                    If Not HidHandle.IsInvalid Then
                        ' Set the Size to the number of bytes in the structure.
                        DeviceAttributes.Size = Marshal.SizeOf(DeviceAttributes)

                        Ret = HidD_GetAttributes(HidHandle, DeviceAttributes)

                        If Ret Then
                            ' Do we have a Mettler-Toledo Hid scale?
                            If GetHidPosType(DeviceAttributes) <> HidPosTypeEnum.NOT_HID_POS_SCALE Then
                                ' Get the serial number if we can
                                GetSerialNumberString(HidHandle, ScaleSerialNumber, 40)
                            End If
                        Else
                            'There was a problem in retrieving the information.
                            myDeviceDetected = False
                        End If
                    End If
                    'Make sure the handle is closed to avoid resource leakage.
                    HidHandle.Close()
                Next Index
            End If

        Catch ex As Exception
            Dim objErrorLog As New CErrorLog
            objErrorLog.ErrorMsgLog("GetMettlerScaleSerialNumber", "CUSBScale", ex.Message, ex.StackTrace)
            objErrorLog = Nothing
        End Try

        Return ScaleSerialNumber
    End Function
    ''' <summary>
    ''' MaxLength counts UTF-16 characters, not bytes.
    ''' </summary>
    Private Function GetSerialNumberString( _
ByVal hidHandle As SafeFileHandle, _
ByRef Destination As String, _
ByVal MaxLength As Integer) As Boolean
        'Returns a string containing the serial number for the USB device that corresponds to the specified hidHandle
        ' (Presumably set to the product's serial number if available)
        Dim StringBytes(0 To (MaxLength * 2) - 1) As Byte
        Dim Success As Boolean

        Try
            Dim serialNumber As String
            ' The buffer is MaxLength * 2 bytes, e.g. 40 characters gives 80 bytes.
            Success = HidD_GetSerialNumberString(hidHandle, StringBytes, StringBytes.Length)
            If Success Then
                ' The whole buffer is decoded, so the text after the serial's terminator is null
                ' padding. TrimEnd below removes it, e.g. "ABC" followed by 37 nulls becomes
                ' "ABC".
                serialNumber = System.Text.Encoding.Unicode.GetString(StringBytes)
                Destination = serialNumber.TrimEnd(ControlChars.NullChar)
                Return True
            Else
                Destination = ""
                Return False
            End If
        Catch ex As Exception
            Dim objErrorLog As New CErrorLog
            objErrorLog.ErrorMsgLog("QuickG2EMail", "CEmailNote", ex.Message, ex.StackTrace)
            objErrorLog = Nothing
            Destination = ""
            Return False
        End Try
    End Function
    Private Function FindDeviceFromGuid( _
    ByVal myGuid As System.Guid, _
    ByRef devicePathName() As String) _
    As Boolean
        ' Routine returns an array of device path names.
        Dim bufferSize As Integer = 0
        ' The first Int32 written into this buffer must be the size of the fixed header, not of
        ' the buffer: 4 + char size (6 with 2-byte chars) in a 32-bit process, 8 in a 64-bit one.
        ' The path text starts at byte offset 4 in both cases.
        Dim detailDataBuffer As IntPtr = IntPtr.Zero
        Dim Result As Boolean
        Dim deviceInfoSet As IntPtr = New IntPtr()
        Dim lastDevice As Boolean = False
        Dim memberIndex As Integer = 0
        Dim deviceInterfaceData As SP_DEVICE_INTERFACE_DATA = New SP_DEVICE_INTERFACE_DATA()
        Dim success As Boolean
        Dim pDevicePathName As IntPtr

        Try
            ' The SetupDiGetClassDevs function returns a handle to a device information set 
            ' that contains requested device information elements for a local computer.
            deviceInfoSet = SetupDiGetClassDevs( _
                myGuid, _
                System.IntPtr.Zero, _
                System.IntPtr.Zero, _
                DIGCF_PRESENT Or DIGCF_DEVICEINTERFACE)

            ' Becomes True once at least one device path has been stored.
            Result = False
            memberIndex = 0
            ' Set once before the loop; the same structure is passed to every enumeration call.
            deviceInterfaceData.cbSize = Marshal.SizeOf(deviceInterfaceData)
            Do
                ' The SetupDiEnumDeviceInterfaces function enumerates the device interfaces 
                ' that are contained in a device information set.
                success = SetupDiEnumDeviceInterfaces( _
                    deviceInfoSet, _
                    System.IntPtr.Zero, _
                    myGuid, _
                    memberIndex, _
                    deviceInterfaceData)

                ' Enumeration stops at the first failed call, whatever its cause, so the loop
                ' always ends.
                If Not success Then
                    lastDevice = True
                Else
                    ' In order to get the path name, you need to allocate some memory to hold the 
                    ' data returned by the SetupDiGetDeviceInterfaceDetail function.

                    ' The first call to SetupDiGetDeviceInterfaceDetail gets the size of the data.
                    success = SetupDiGetDeviceInterfaceDetail( _
                        deviceInfoSet, _
                        deviceInterfaceData, _
                        IntPtr.Zero, _
                        0, _
                        bufferSize, _
                        IntPtr.Zero)

                    ' Allocate the buffer for device path
                    detailDataBuffer = Marshal.AllocHGlobal(bufferSize)
                    'Store the structure size into the buffer
                    Marshal.WriteInt32(detailDataBuffer, _
                        CInt(IIf(IntPtr.Size = 4, 4 + Marshal.SystemDefaultCharSize, 8)))

                    ' The second call to SetupDiGetDeviceInterfaceDetail retrieves the device path.
                    success = SetupDiGetDeviceInterfaceDetail( _
                        deviceInfoSet, _
                        deviceInterfaceData, _
                        detailDataBuffer, _
                        bufferSize, _
                        bufferSize, _
                        IntPtr.Zero)

                    ' Skip over cbsize (4 bytes) to get the address of the devicePathName.
                    pDevicePathName = New System.IntPtr(detailDataBuffer.ToInt64 + 4)
                    ' Retrieves the device path from a buffer starting at pDevicePathName
                    devicePathName(memberIndex) = Marshal.PtrToStringAuto(pDevicePathName)

                    ' The buffer is no longer required. Free the buffer memory and reference it with a zero.
                    If detailDataBuffer <> IntPtr.Zero Then
                        ' Free the memory allocated previously by AllocHGlobal.
                        Marshal.FreeHGlobal(detailDataBuffer)
                    End If
                    Result = True
                End If
                ' memberIndex is also the slot in devicePathName, so paths fill slots 0 to n-1 in
                ' order.
                memberIndex = memberIndex + 1 'Looks till the end of list
            Loop Until lastDevice = True
            Return Result
        Catch ex As Exception
            ' Rethrown to the caller, which logs it; Finally still destroys the device list first.
            Throw
        Finally
            'Release entire list
            If deviceInfoSet <> IntPtr.Zero Then
                SetupDiDestroyDeviceInfoList(deviceInfoSet)
            End If
        End Try
    End Function
    ''' <summary>
    ''' Classifies a device by vendor, product and version. Any product with PB_Vid is
    ''' PB_MEGA_SCALE. With MT_Vid, only product IDs &amp;HF000 to &amp;HF007 inclusive are scales.
    ''' For example, VID &amp;HEB8, PID &amp;HF003 and version &amp;H226 give
    ''' MT_HID_POS_SCALE_CONFIGURABLE, while PID &amp;HF008 gives NOT_HID_POS_SCALE.
    ''' </summary>
    Private Function GetHidPosType(ByVal DeviceAttributes As HIDD_ATTRIBUTES) As HidPosTypeEnum
        ' Mettler Toledo VID
        Dim HidPosType As HidPosTypeEnum = HidPosTypeEnum.NOT_HID_POS_SCALE

        ' Productive Business DLP, Mega-5000C, Mega-6000C, C/CK/CKW/CKL/CU/CX/CXL, M//MK/MKW, D/DK/DKH-100/R, SCK-1-10B, FM1-90, Mec1-103-1, DE-55IS-A/B/N, TM, TM-1/2, OEM-1/2 T/2 J, OEM-5/6
        If DeviceAttributes.VendorID = PB_Vid Then
            HidPosType = HidPosTypeEnum.PB_MEGA_SCALE
        ElseIf DeviceAttributes.VendorID = MT_Vid Then

            Dim bln1 As Integer
            If DeviceAttributes.ProductID >= MT_HidPosPidMin AndAlso DeviceAttributes.ProductID <= MT_HidPosPidMax Then
                bln1 = 1
            Else
                bln1 = 0
            End If

            ' Mettler-Toledo HID POS scales use the Version Number to indicate the feature set.
            If bln1 Then
                ' The version thresholds rise (&H224, &H228, &H230) and are tested in that order,
                ' so each branch covers a half-open range. Reordering them would misclassify
                ' devices.
                If DeviceAttributes.VersionNumber < MT_HidPosConfigurable Then
                    HidPosType = HidPosTypeEnum.MT_HID_POS_SCALE
                ElseIf DeviceAttributes.VersionNumber < MT_HidPosExpandWeight Then
                    ' Configurable OPOS Pos protocol
                    HidPosType = HidPosTypeEnum.MT_HID_POS_SCALE_CONFIGURABLE
                ElseIf DeviceAttributes.VersionNumber < MT_HidPosIPBProtocol Then
                    ' Expand or AIS (MettlerAIS.dll) Pos protocol
                    HidPosType = HidPosTypeEnum.MT_POS_SCALE_EXPAND_WEIGHT
                Else
                    ' with MettlerIBP.dll
                    HidPosType = HidPosTypeEnum.MT_POS_SCALE_IBP_PROTOCOL
                End If

            End If
        End If

        Return HidPosType
    End Function
#End Region

End Class
