' Example: the licence library's activation dialog, opened as the program opens it. App.config
' points the licence service at the stand-in on this machine.
Imports velrifen
Imports velrifen.ws

Module Program

    Sub Main(ByVal args As String())
        Dim language As Integer = If(args.Length > 0, CInt(args(0)), 1)
        Dim activation As New FormActivation(language, LocalSettings.helpURL, "#activation", LocalSettings.helpbrowser)
        activation.ShowDialog()
        Console.WriteLine("Active: " & activation.isactive)
    End Sub

End Module
