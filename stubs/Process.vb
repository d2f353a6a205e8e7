' Stand-in for System.Diagnostics.Process.Start(address), compiled into EldaRix, where frmMain's
' Process.Start finds it first. Mono 6.8 on Linux fails that call with "Cannot find the specified
' file" instead of handing the address to the desktop's browser; this hands it to xdg-open there.
Friend Class Process
    Public Shared Function Start(fileName As String) As System.Diagnostics.Process
        If Environment.OSVersion.Platform <> PlatformID.Unix Then Return System.Diagnostics.Process.Start(fileName)
        Return System.Diagnostics.Process.Start("xdg-open", """" & fileName & """")
    End Function
End Class
