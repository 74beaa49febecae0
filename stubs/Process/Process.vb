' Stand-in for one member of Mono's System.Diagnostics.Process: under Mono 6.8 here,
' Process.Start(address) throws "Cannot find the specified file" for a web address instead of
' handing it to the desktop's opener. Start(fileName) does what Process.Start does and, where Mono
' fails so, hands the name to xdg-open; every other member is System.Diagnostics.Process's own.
Public Class Process
    Inherits System.Diagnostics.Process

    Public Shared Overloads Function Start(ByVal fileName As String) As System.Diagnostics.Process
        Try
            Return System.Diagnostics.Process.Start(fileName)
        Catch ex As System.ComponentModel.Win32Exception
            Return System.Diagnostics.Process.Start("xdg-open", """" & fileName & """")
        End Try
    End Function
End Class
