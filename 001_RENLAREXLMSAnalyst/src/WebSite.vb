''' <summary>
''' Opens a web site in the user's browser. Mono on Unix cannot start a URL itself, so there the URL
''' goes to xdg-open; elsewhere it is started as it is.
''' </summary>
Friend Module WebSite
    Friend Sub Open(ByVal url As String)
        If Environment.OSVersion.Platform = PlatformID.Unix Then
            System.Diagnostics.Process.Start("xdg-open", url)
        Else
            System.Diagnostics.Process.Start(url)
        End If
    End Sub
End Module
