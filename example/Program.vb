''' <summary>
''' Does the Outlook add-in host's part: creates the module by its ProgId, starts it, reads its
''' values, opens an explorer, asks for each section name given on the command line, then shuts
''' it down.
''' </summary>
Module Program

    ''' <summary>
    ''' The host engine that the module is handed at start-up.
    ''' </summary>
    Private Class Engine
        Implements IEngineAPI
    End Class

    Sub Main(ByVal args As String())
        Dim module1 As IModuleAPI = CreateObject("CDupElim_NET.CDupElim")

        module1.YSStartup(New Engine)
        Console.WriteLine("Key: " & module1.Key)
        Console.WriteLine("RegistryName: " & module1.RegistryName)
        Console.WriteLine("FriendlyName: " & module1.FriendlyName)
        Console.WriteLine("User: " & module1.User)
        Console.WriteLine("Version: " & module1.Version)

        module1.YSExplorerOpen(Nothing)

        For Each section As String In args
            Console.WriteLine(section & ": " & module1.YSSendMessage(section))
        Next

        module1.YSShutdown()
    End Sub

End Module
