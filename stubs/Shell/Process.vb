' Stand-in for Windows' shell execute behind Process.Start(file or URL), which opens the file or URL
' with the program the desktop has for it. Debian's Mono finds the desktop's opener (xdg-open) but
' never runs it, and throws. Compiled into each program in the framework's namespace, as the OleDb
' stand-in is, so that Process.Start(String), the only Process member the programs call, reaches it
' whether written as Process or System.Diagnostics.Process; it hands the file or URL to xdg-open.
' A file that does not exist fails as shell execute fails.
Namespace Global.System.Diagnostics

    Friend NotInheritable Class Process

        Public Shared Sub Start(ByVal fileName As String)
            If Not fileName.Contains("://") AndAlso Not IO.File.Exists(fileName) Then Throw New ComponentModel.Win32Exception(2)
            Shell("xdg-open """ & fileName & """", AppWinStyle.Hide)
        End Sub

    End Class

End Namespace
