' Stand-in for one member of Visual Basic's run-time library: My.Computer.Network.DownloadFile
' with showUI True throws under Mono here (a NullReferenceException in the run-time's progress
' dialog). This does the download as the arguments ask, without the progress dialog; every other
' member is the run-time library's own.
Namespace My

    Partial Friend Class MyComputer
        Private ReadOnly networkStandIn As New NetworkStandIn

        Public Shadows ReadOnly Property Network As NetworkStandIn
            Get
                Return networkStandIn
            End Get
        End Property
    End Class

    Friend Class NetworkStandIn
        Inherits Global.Microsoft.VisualBasic.Devices.Network

        Public Shadows Sub DownloadFile(ByVal address As String, ByVal destinationFileName As String, ByVal userName As String, ByVal password As String, ByVal showUI As Boolean, ByVal connectionTimeout As Integer, ByVal overwrite As Boolean)
            If Not overwrite AndAlso IO.File.Exists(destinationFileName) Then
                Throw New IO.IOException("The file " & destinationFileName & " already exists.")
            End If
            Dim request As Net.WebRequest = Net.WebRequest.Create(address)
            request.Timeout = connectionTimeout
            If Not String.IsNullOrEmpty(userName) Then
                request.Credentials = New Net.NetworkCredential(userName, password)
            End If
            Using response As Net.WebResponse = request.GetResponse()
                Using source As IO.Stream = response.GetResponseStream()
                    Using target As IO.Stream = IO.File.Create(destinationFileName)
                        source.CopyTo(target)
                    End Using
                End Using
            End Using
        End Sub
    End Class
End Namespace
