''' <summary>
''' Asks for help as a program does: ShowHelp configFile helpDirectory version topicID...
''' prints the help's title and each topic's address.
''' </summary>
Module Program

    Sub Main(args As String())
        Dim config As New CynoDor.Help.HelpConfig(args(0), args(1), CInt(args(2)))
        Console.WriteLine(config.HelpFile.GetTitle())
        For Each topicID In args.Skip(3)
            Console.WriteLine(config.GetUri(CInt(topicID)))
        Next
    End Sub

End Module
