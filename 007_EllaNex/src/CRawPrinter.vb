' Sends raw bytes to a named Windows printer through the spooler functions in winspool.Drv, so the
' printer receives the data unchanged instead of rendered by a driver. SendFileToPrinter and
' SendStringToPrinter each copy their input into unmanaged memory and pass the pointer and byte
' count to SendBytesToPrinter. SendBytesToPrinter opens the printer, starts a document and a page,
' writes once, then ends the page and document and closes the printer in reverse order. The
' ComClass attribute exposes the class to COM, and all three public methods share the P/Invoke
' declarations and the DOCINFOA layout.
Option Explicit On

Imports System.Runtime.InteropServices
Imports System.IO

<ComClass(CRawPrinter.ClassId, CRawPrinter.InterfaceId, CRawPrinter.EventsId)> _
Public Class CRawPrinter

#Region "COM GUIDs"
    ''' <summary>
    ''' Fixed COM identifiers for the class, its interface and its event interface; registered COM
    ''' clients bind to these values, so changing one breaks existing callers.
    ''' </summary>
    Public Const ClassId As String = "5b3660ef-77e4-4ce2-833d-0f1c391536fa"
    Public Const InterfaceId As String = "90f70672-fae9-43cd-87e0-b3bac0177678"
    Public Const EventsId As String = "33bda5fa-899f-4f71-bcb7-d46a297952a0"
#End Region

    ' Structure and API declarions:
    <StructLayout(LayoutKind.Sequential)> _
    Public Class DOCINFOA
        ''' <summary>
        ''' Sequential layout with ANSI string pointers matches the spooler's level-1 document-info
        ''' structure; leaving pOutputFile as Nothing sends output to the printer rather than to a
        ''' file.
        ''' </summary>
        <MarshalAs(UnmanagedType.LPStr)> Public pDocName As String
        <MarshalAs(UnmanagedType.LPStr)> Public pOutputFile As String
        <MarshalAs(UnmanagedType.LPStr)> Public pDataType As String
    End Class
    ''' <summary>
    ''' The ANSI entry points are bound by exact name and pass strings as single-byte text, and
    ''' SetLastError lets Marshal.GetLastWin32Error read the failure code after a call.
    ''' </summary>
    <DllImport("winspool.Drv", EntryPoint:="OpenPrinterA", SetLastError:=True, _
    CharSet:=CharSet.Ansi, ExactSpelling:=True, _
    CallingConvention:=CallingConvention.StdCall)> Public Shared Function OpenPrinter(<MarshalAs(UnmanagedType.LPStr)> ByVal szPrinter As String, _
    ByRef hPrinter As IntPtr, ByVal pd As Int32) As Boolean
    End Function
    <DllImport("winspool.Drv", EntryPoint:="ClosePrinter", SetLastError:=True, _
    ExactSpelling:=True, _
    CallingConvention:=CallingConvention.StdCall)> Public Shared Function ClosePrinter(ByVal hPrinter As IntPtr) As Boolean
    End Function
    <DllImport("winspool.Drv", EntryPoint:="StartDocPrinterA", SetLastError:=True, _
    CharSet:=CharSet.Ansi, ExactSpelling:=True, _
    CallingConvention:=CallingConvention.StdCall)> Public Shared Function StartDocPrinter(ByVal hPrinter As IntPtr, ByVal level As Int32, _
        <[In](), MarshalAs(UnmanagedType.LPStruct)> ByVal di As DOCINFOA) As Boolean
    End Function
    <DllImport("winspool.Drv", EntryPoint:="EndDocPrinter", SetLastError:=True, _
    ExactSpelling:=True, _
    CallingConvention:=CallingConvention.StdCall)> Public Shared Function EndDocPrinter(ByVal hPrinter As IntPtr) As Boolean
    End Function
    <DllImport("winspool.Drv", EntryPoint:="StartPagePrinter", SetLastError:=True, _
    ExactSpelling:=True, _
    CallingConvention:=CallingConvention.StdCall)> Public Shared Function StartPagePrinter(ByVal hPrinter As IntPtr) As Boolean
    End Function
    <DllImport("winspool.Drv", EntryPoint:="EndPagePrinter", SetLastError:=True, _
    ExactSpelling:=True, _
    CallingConvention:=CallingConvention.StdCall)> Public Shared Function EndPagePrinter(ByVal hPrinter As IntPtr) As Boolean
    End Function
    ''' <summary>
    ''' Takes an unmanaged pointer and a byte count instead of a managed array, so callers allocate
    ''' and free the buffer themselves; dwWritten returns how many bytes the spooler accepted.
    ''' </summary>
    <DllImport("winspool.Drv", EntryPoint:="WritePrinter", SetLastError:=True, _
    ExactSpelling:=True, _
    CallingConvention:=CallingConvention.StdCall)> Public Shared Function WritePrinter(ByVal hPrinter As IntPtr, ByVal pBytes As IntPtr, _
        ByVal dwCount As Int32, ByRef dwWritten As Int32) As Boolean
    End Function

    'Method: Sends a byte array to a specified printer.
    Public Function SendBytesToPrinter(ByVal szPrinterName As String, ByVal pBytes As IntPtr, ByVal dwCount As Int32) As Boolean
        Dim iError As Integer = 0
        Dim dwWritten As Int32 = 0
        Dim bOpened As Boolean
        Dim hPrinter As New IntPtr(0)
        Dim pd As Int32 = 0
        Dim di As New DOCINFOA()
        Dim bSuccess As Boolean = False
        ' The RAW data type has the spooler pass the bytes straight to the device, and the
        ' document name is what the print queue shows.
        di.pDocName = "G2 Shipping Label"
        di.pDataType = "RAW"
        Try
            bOpened = OpenPrinter(szPrinterName, hPrinter, pd)
        Catch ex As Exception
            ' If OpenPrinter throws after the handle was set, a positive handle value is still
            ' treated as an open printer and the normal flow continues.
            If hPrinter.ToInt32() > 0 Then
                bOpened = True
            Else
                bOpened = False
            End If
        End Try
        If bOpened Then
            ' Level 1 matches DOCINFOA. Each End call runs only if its matching Start succeeded,
            ' and the printer is closed whenever it was opened. The return value reflects
            ' WritePrinter alone, so a failed StartDoc or StartPage leaves it False.
            If StartDocPrinter(hPrinter, 1, di) Then
                If StartPagePrinter(hPrinter) Then
                    bSuccess = WritePrinter(hPrinter, pBytes, dwCount, dwWritten)
                    EndPagePrinter(hPrinter)
                End If
                EndDocPrinter(hPrinter)
            End If
            ClosePrinter(hPrinter)
        End If
        If bSuccess = False Then iError = Marshal.GetLastWin32Error()

        Return bSuccess
    End Function

    'Method: Sends a file to a specified printer.
    Public Function SendFileToPrinter(ByVal szPrinterName As String, ByVal szFileName As String) As Boolean
        Dim bSuccess As Boolean
        Dim fiFile As New FileStream(szFileName, FileMode.Open, FileAccess.Read)
        Dim bwFile As New BinaryReader(fiFile)
        Dim bBytes((fiFile.Length - 1)) As Byte
        bSuccess = False

        Dim pUnmanagedBytes As New IntPtr(0)
        Dim nLength As Integer

        Try
            ' The whole file is read into memory at once; Convert.ToInt32 throws OverflowException
            ' for files larger than Int32.MaxValue bytes, before any unmanaged memory is
            ' allocated.
            nLength = Convert.ToInt32(fiFile.Length)
            bBytes = bwFile.ReadBytes(nLength)
            ' CoTaskMem is used because SendBytesToPrinter needs an unmanaged pointer, and the
            ' block is freed once the send returns.
            pUnmanagedBytes = Marshal.AllocCoTaskMem(nLength)
            Marshal.Copy(bBytes, 0, pUnmanagedBytes, nLength)
            bSuccess = SendBytesToPrinter(szPrinterName, pUnmanagedBytes, nLength)
            Marshal.FreeCoTaskMem(pUnmanagedBytes)
            Return bSuccess
        Catch ex As Exception
            Throw
        Finally
            ' Closes the stream whether the send succeeds or throws; the BinaryReader wraps this
            ' same stream.
            If Not fiFile Is Nothing Then
                fiFile.Close()
                fiFile.Dispose()
            End If
        End Try
    End Function


    'Method: Sends a string to a specified printer.
    Public Function SendStringToPrinter(ByVal szPrinterName As String, ByVal szString As String) As Boolean
        Dim pBytes As IntPtr
        Dim dwCount As Int32

        Try
            ' The byte count is the string's character count, which matches the ANSI bytes when
            ' each character maps to one byte. For "ABC", three bytes are written, and the
            ' terminating null added by StringToCoTaskMemAnsi is not sent. A Nothing string throws
            ' NullReferenceException here.
            dwCount = szString.Length()
            pBytes = Marshal.StringToCoTaskMemAnsi(szString)
            Dim bSuccess As Boolean = SendBytesToPrinter(szPrinterName, pBytes, dwCount)
            Marshal.FreeCoTaskMem(pBytes)
            Return bSuccess
        Catch ex As Exception
            Throw
        End Try
    End Function

End Class
