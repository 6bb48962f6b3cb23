' Stand-in for OpenNETCF.Diagnostics.Process: starts a program through System.Diagnostics.Process.
Namespace OpenNETCF.Diagnostics

    Public NotInheritable Class Process
        Public Shared Function Start(ByVal fileName As String, ByVal arguments As String) As System.Diagnostics.Process
            Return System.Diagnostics.Process.Start(fileName, arguments)
        End Function
    End Class

End Namespace
