Imports System.IO
Imports Xunit

''' <summary>
''' Runs each test in a fresh working directory, with the shipped USPS rate files at hand in
''' RatesDir.
''' </summary>
Public MustInherit Class Scratch
    Implements IDisposable

    Private ReadOnly _before As String = Environment.CurrentDirectory
    Protected ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), "alvotor" & Guid.NewGuid().ToString("N"))
    Protected Shared ReadOnly RatesDir As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "USPSXMLRates") & Path.DirectorySeparatorChar

    Protected Sub New()
        Directory.CreateDirectory(Dir)
        Environment.CurrentDirectory = Dir
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Environment.CurrentDirectory = _before
        Directory.Delete(Dir, True)
    End Sub
End Class
