Namespace My

    Partial Friend NotInheritable Class MySettings

        ''' <summary>
        ''' Mono's data bindings follow a source's NameChanged event rather than PropertyChanged,
        ''' so this tells the Welcome box's Sync Version label when getCurrentVersion sets it.
        ''' </summary>
        Public Event TPPSyncVersionChanged As EventHandler

        Protected Overrides Sub OnPropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs)
            MyBase.OnPropertyChanged(sender, e)
            If e.PropertyName = "TPPSyncVersion" Then
                RaiseEvent TPPSyncVersionChanged(Me, EventArgs.Empty)
            End If
        End Sub
    End Class
End Namespace
