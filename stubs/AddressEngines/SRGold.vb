' Stand-in for the Street-Rite engine's type library (SRGold: interface SRObject, class
' SRObjectClass), which cannot be had here. It has only the members 001's StreetRite calls, and
' codes an address with the rules in AddressRules.vb, always standardizing the street: error code
' 6 when no street is given, 2 when the ZIP is malformed or missing along with city or state;
' correction codes 3 (street standardized), M (suffix), N (directional) and T (zip+4 assigned).
Imports System.Collections.Generic

Namespace SRGold

    Public Interface SRObject
        Property Use_Mixed_Case As Boolean
        Function Initialize(ByVal database As String) As Boolean
        Sub ClearBuffers()
        Sub SetField(ByVal name As String, ByVal value As String)
        Function Lookup() As Boolean
        Function GetField(ByVal name As String) As String
    End Interface

    Public Class SRObjectClass
        Implements SRObject

        Private ReadOnly _in As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        Private ReadOnly _out As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        Private _initialized As Boolean

        Public Property Use_Mixed_Case As Boolean Implements SRObject.Use_Mixed_Case

        ''' <summary>Only the "national" database is held.</summary>
        Public Function Initialize(ByVal database As String) As Boolean Implements SRObject.Initialize
            _initialized = String.Equals(database, "national", StringComparison.OrdinalIgnoreCase)
            Return _initialized
        End Function

        Public Sub ClearBuffers() Implements SRObject.ClearBuffers
            _in.Clear()
            _out.Clear()
        End Sub

        Public Sub SetField(ByVal name As String, ByVal value As String) Implements SRObject.SetField
            _in(name) = value
        End Sub

        Public Function GetField(ByVal name As String) As String Implements SRObject.GetField
            Dim value As String = Nothing
            Return If(_out.TryGetValue(name, value), value, "")
        End Function

        Public Function Lookup() As Boolean Implements SRObject.Lookup
            If Not _initialized Then Throw New InvalidOperationException("Street-Rite has not been initialized.")
            Return AddressRules.CodeBuffers(_in, _out, True, Use_Mixed_Case).Fault = AddressFault.None
        End Function

    End Class

End Namespace
