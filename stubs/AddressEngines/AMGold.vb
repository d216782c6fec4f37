' Stand-in for the AccuMail Gold engine's type library (AMGold: interface Z4Object, class
' Z4ObjectClass), which cannot be had here. It has only the members 001's Accumail calls, and
' codes an address with the rules in AddressRules.vb: error code 6 when no street is given, 2 when
' the ZIP is malformed or missing along with city or state; correction codes 3 (street
' standardized), M (suffix), N (directional) and T (zip+4 assigned).
Imports System.Collections.Generic

Namespace AMGold

    Public Interface Z4Object
        Property Standardize_Streets As Boolean
        Property Use_Alias As Boolean
        Property Use_Mixed_Case As Boolean
        Property Enable_DPV As Boolean
        Property Enable_RDI As Boolean
        Property Show_Errors As Boolean
        Function Initialize(ByVal dataPath As String, ByVal database As String) As Boolean
        Function GetExpirationDays(ByVal database As String) As Short
        Function GetAccuMailVersion() As String
        Sub ClearBuffers()
        Sub SetField(ByVal name As String, ByVal value As String)
        Function Lookup() As Boolean
        Function GetField(ByVal name As String) As String
    End Interface

    Public Class Z4ObjectClass
        Implements Z4Object

        Private ReadOnly _in As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        Private ReadOnly _out As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        Private _database As String

        Public Property Standardize_Streets As Boolean Implements Z4Object.Standardize_Streets
        Public Property Use_Alias As Boolean Implements Z4Object.Use_Alias
        Public Property Use_Mixed_Case As Boolean Implements Z4Object.Use_Mixed_Case
        Public Property Enable_DPV As Boolean Implements Z4Object.Enable_DPV
        Public Property Enable_RDI As Boolean Implements Z4Object.Enable_RDI
        Public Property Show_Errors As Boolean Implements Z4Object.Show_Errors

        ''' <summary>Only the "national" database is held.</summary>
        Public Function Initialize(ByVal dataPath As String, ByVal database As String) As Boolean Implements Z4Object.Initialize
            If Not String.Equals(database, "national", StringComparison.OrdinalIgnoreCase) Then Return False
            _database = database
            Return True
        End Function

        Public Function GetExpirationDays(ByVal database As String) As Short Implements Z4Object.GetExpirationDays
            If _database Is Nothing OrElse Not String.Equals(database, _database, StringComparison.OrdinalIgnoreCase) Then Return 0
            Return CShort(AddressRules.DaysRemaining())
        End Function

        Public Function GetAccuMailVersion() As String Implements Z4Object.GetAccuMailVersion
            Return "AccuMail Gold stand-in 1.0"
        End Function

        Public Sub ClearBuffers() Implements Z4Object.ClearBuffers
            _in.Clear()
            _out.Clear()
        End Sub

        Public Sub SetField(ByVal name As String, ByVal value As String) Implements Z4Object.SetField
            _in(name) = value
        End Sub

        Public Function GetField(ByVal name As String) As String Implements Z4Object.GetField
            Dim value As String = Nothing
            Return If(_out.TryGetValue(name, value), value, "")
        End Function

        Public Function Lookup() As Boolean Implements Z4Object.Lookup
            If _database Is Nothing Then Throw New InvalidOperationException("AccuMail Gold has not been initialized.")
            Dim a As CheckedAddress = AddressRules.CodeBuffers(_in, _out, Standardize_Streets, Use_Mixed_Case)
            If a.Fault <> AddressFault.None Then Return False
            If Enable_DPV Then
                _out("Dpv") = If(a.HasPrimaryNumber AndAlso a.Plus4 <> "", "Y", "N")
                _out("Footnotes") = If(_out("Dpv") = "Y", "AABB", "AAM1")
            End If
            If Enable_RDI Then _out("RDI") = If(a.Residential, "Y", "N")
            Return True
        End Function

    End Class

End Namespace
