' Stand-in for Windows' shell execute behind Process.Start(file or URL): it opens the file or URL with
' the program the desktop has for it. Debian's Mono finds the desktop's opener (xdg-open) but never
' runs it, and throws. Compiled into each program with no namespace of its own, so it is the
' program's root-namespace Process that the programs' Process.Start(String) calls reach; it hands the
' file or URL to xdg-open. A file that does not exist fails as shell execute fails.
Friend NotInheritable Class Process

    Public Shared Function Start(ByVal fileName As String) As System.Diagnostics.Process
        If Not fileName.Contains("://") AndAlso Not IO.File.Exists(fileName) Then Throw New System.ComponentModel.Win32Exception(2)
        Return System.Diagnostics.Process.Start(New System.Diagnostics.ProcessStartInfo("xdg-open", """" & fileName & """") With {.UseShellExecute = False})
    End Function

End Class
