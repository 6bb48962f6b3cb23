' Stand-in for OpenNETCF.Diagnostics.Process: starts a program through System.Diagnostics.Process.
' The arguments are a device path (with "\"); as MONO_IOMAP does for files, it becomes this
' machine's path, quoted so that Mono's shell-style splitting keeps it whole.
Namespace OpenNETCF.Diagnostics

    Public NotInheritable Class Process
        Public Shared Function Start(ByVal fileName As String, ByVal arguments As String) As System.Diagnostics.Process
            Return System.Diagnostics.Process.Start(fileName, """" & arguments.Replace("\"c, System.IO.Path.DirectorySeparatorChar) & """")
        End Function
    End Class

End Namespace
