''' <summary>
''' Hosts the three address validation classes over .NET Remoting: a TCP channel named "tcpg2"
''' (the name AddressValidationWrapper uses) on the port given, bound to the address given, with
''' Accumail, StreetRite and SatoriAV published client-activated, so each client keeps its own
''' object between calls. Usage: AddressValidationServer [port (8085)] [address (127.0.0.1)].
''' Runs until it is stopped.
''' </summary>
Module Program

    Sub Main(ByVal args() As String)
        Dim port As Integer = If(args.Length > 0, CInt(args(0)), 8085)
        Dim props As New Hashtable
        props("name") = "tcpg2"
        props("port") = port
        props("bindTo") = If(args.Length > 1, args(1), "127.0.0.1")
        ChannelServices.RegisterChannel(New TcpChannel(props, Nothing, Nothing), False)

        RemotingConfiguration.RegisterActivatedServiceType(GetType(AddressValidation.Accumail))
        RemotingConfiguration.RegisterActivatedServiceType(GetType(AddressValidation.StreetRite))
        RemotingConfiguration.RegisterActivatedServiceType(GetType(AddressValidation.SatoriAV))

        Console.WriteLine("Address validation server listening on " & props("bindTo") & ":" & port)
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub

End Module
