Imports System.Security.AccessControl
Module FileExtension
    ''' <summary>
    ''' Registers pExtension for the current user only, under HKCU\Software\Classes, so no admin
    ''' rights are needed. The ProgID is the extension minus its first character plus "_auto_file",
    ''' e.g. ".qq" gives "qq_auto_file". Any exception returns False.
    ''' </summary>
    Public Function registerExtensionForCurrentUser(pExtension As String, pPathOfProgramm As String, pIconPath As String, pDescription As String) As Boolean
        ' http://msdn.microsoft.com/en-us/library/windows/desktop/ee872121(v=vs.85).aspx
        ' http://www.codeproject.com/Tips/276444/Testing-Existence-of-Files-and-Folders
        Try
            Const lCurrentUser = "Software\Classes\"
            ' Substring(1) assumes pExtension starts with the dot; an empty string throws and ends
            ' in False.
            Dim lQQExt = pExtension.Substring(1, pExtension.Length - 1) & "_auto_file"
            ' To change a registry key, just overwrite it
            Dim HKEY_CLASS_ROOT As Microsoft.Win32.RegistryKey = My.Computer.Registry.CurrentUser.OpenSubKey(lCurrentUser, True)
            HKEY_CLASS_ROOT = HKEY_CLASS_ROOT.CreateSubKey(pExtension)
            HKEY_CLASS_ROOT.SetValue("", lQQExt)
            ' FileType
            Dim lRegFileExtension As Microsoft.Win32.RegistryKey = My.Computer.Registry.CurrentUser.CreateSubKey(lCurrentUser & lQQExt)
            lRegFileExtension.SetValue("FriendlyTypeName", pDescription)
            lRegFileExtension.CreateSubKey("DefaultIcon").SetValue("", pIconPath)
            ' Quoting both the program path and %1 keeps paths with spaces as one argument each.
            lRegFileExtension.CreateSubKey("shell").CreateSubKey("open").CreateSubKey("command").SetValue("", """" & pPathOfProgramm & """ ""%1""")

            ' Clear the explorer's own choices for the extension
            Dim regOpenWithProgids As Microsoft.Win32.RegistryKey = My.Computer.Registry.CurrentUser.OpenSubKey("Software\Microsoft\Windows\CurrentVersion\Explorer\FileExts\" & pExtension & "\OpenWithProgids", True)
            If IsNothing(regOpenWithProgids) = False Then
                Dim liValueNames() As String = regOpenWithProgids.GetValueNames()
                For i As Integer = 0 To liValueNames.Length - 1
                    ' Removing every OpenWithProgids value drops other programs' claims on the
                    ' extension.
                    regOpenWithProgids.DeleteValue(liValueNames(i))
                Next
            End If

            ' MRUList
            Dim regOpenWithList As Microsoft.Win32.RegistryKey = My.Computer.Registry.CurrentUser.OpenSubKey("Software\Microsoft\Windows\CurrentVersion\Explorer\FileExts\" & pExtension & "\OpenWithList", True)
            If IsNothing(regOpenWithList) = False Then
                Dim liValueNames() As String = regOpenWithList.GetValueNames()
                For Each lValue In liValueNames
                    ' MRUList is kept, then rewritten so the single entry "a" points at
                    ' the extension's ProgID and comes first.
                    If lValue <> "MRUList" Then
                        regOpenWithList.DeleteValue(lValue)
                    End If
                Next
                regOpenWithList.SetValue("a", lQQExt)
                regOpenWithList.SetValue("MRUList", "a")
            End If

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Registers a text-like file type: the extension key under HKCU\Software\Classes with Content Type
    ''' text/plain and PerceivedType text, and the type keys under HKCR. Returns False on any
    ''' exception.
    ''' </summary>
    Private Function Registerfile(endung As String,
    namedesdateityps As String,
    pfadzuprogramm As String,
    pfadzuicon As String) As Boolean

        Try
            'Namen des Dateityps festlegen
            Dim Namen As String = namedesdateityps
            'Pfad zur Dateiendung
            Dim Pfad1 As String = "Software\Classes\" & endung
            'Pfad zur ShellNew
            Dim Pfad2 As String = Pfad1 & "\ShellNew"
            'Name von ContentType
            Dim NameContentType As String = "Content Type"
            'Wert von Content Type
            Dim ValueContentType As String = "text/plain"
            'Name von PerceivedType
            Dim NamePerceivedType As String = "PerceivedType"
            'Wert von PerceivedType
            Dim ValuePerceivedType As String = "text"
            'Name für Nullfile
            Dim NameNullfile As String = "Nullfile"

            'Registrierung vornehmen
            Dim Dateiendung As Microsoft.Win32.RegistryKey = My.Computer.Registry.CurrentUser.CreateSubKey(Pfad1)
            Dateiendung.SetValue("", Namen)
            Dateiendung.SetValue(NameContentType, ValueContentType)
            Dateiendung.SetValue(NamePerceivedType, ValuePerceivedType)

            Dim ShellNewKey1 As Microsoft.Win32.RegistryKey = My.Computer.Registry.CurrentUser.CreateSubKey(Pfad2)
            ' A Nullfile value under ShellNew lets Explorer's New menu create an empty file of
            ' this type.
            ShellNewKey1.SetValue(NameNullfile, "")

            'Definieren der Namen
            'Pfad zum Anzeigenamen
            Dim Pfad3 As String = namedesdateityps
            'Pfad zu Open, also was beim doppelklick aufgerufen wird
            Dim Pfad4 As String = namedesdateityps & "\shell\open\command"
            'Pfad zum Icon
            Dim Pfad5 As String = namedesdateityps & "\DefaultIcon"
            'Wert von Pfad3
            Dim Wert1 As String = namedesdateityps
            'Pfad
            Dim Wert2 As String = """" & pfadzuprogramm & """ ""%1"""
            'Pfad
            Dim Wert3 As String = """" & pfadzuicon & """"

            Dim regkey1 As Microsoft.Win32.RegistryKey
            regkey1 = My.Computer.Registry.ClassesRoot.CreateSubKey(Pfad3)
            regkey1.SetValue("", Wert1)

            Dim regkey2 As Microsoft.Win32.RegistryKey
            regkey2 = My.Computer.Registry.ClassesRoot.CreateSubKey(Pfad4)
            regkey2.SetValue("", Wert2)

            Dim regkey3 As Microsoft.Win32.RegistryKey
            regkey3 = My.Computer.Registry.ClassesRoot.CreateSubKey(Pfad5)
            regkey3.SetValue("", Wert3)
            Registerfile = True

        Catch ex As Exception
            Registerfile = False
        End Try
    End Function

End Module
