' Part of the working replacement of the library JK_Bibliotekax_4, written for this project.
' Opens an address in the browser. JK_Google imports this module, so its Process.Start(url) comes
' here: on Windows it is System.Diagnostics.Process.Start; elsewhere (Mono's Process.Start(url)
' fails on Linux) it runs xdg-open with the address, which with no desktop runs the program named
' in the BROWSER environment variable.
Public Module Module_Przegladarka_Based

    Public Class Process
        Public Shared Function Start(Adres As String) As Diagnostics.Process
            If Environment.OSVersion.Platform = PlatformID.Win32NT Then Return Diagnostics.Process.Start(Adres)
            Return Diagnostics.Process.Start(New ProcessStartInfo("xdg-open", """" & Adres & """") With {.UseShellExecute = False})
        End Function
    End Class

End Module
