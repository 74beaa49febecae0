' Stand-in for ClickOnce's System.Deployment.Application.ApplicationDeployment, which can't be had
' here: Mono's System.Deployment lacks the class. It holds only the members that Form1_Load names.
' The program is never network deployed here, so there is no current deployment to give.
Namespace Global.System.Deployment.Application

    Public Class ApplicationDeployment

        Public Shared ReadOnly Property CurrentDeployment As ApplicationDeployment
            Get
                Throw New InvalidOperationException("The application is not network deployed.")
            End Get
        End Property

        Public ReadOnly Property CurrentVersion As Version
            Get
                Return New Version(0, 0)
            End Get
        End Property
    End Class
End Namespace
