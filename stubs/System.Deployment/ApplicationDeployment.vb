' Stand-in for the .NET Framework's ClickOnce ApplicationDeployment, which Mono does not have.
' It holds only the members frmMain_Load calls and reports a copy that was never network deployed.
Namespace Global.System.Deployment.Application

    Public NotInheritable Class ApplicationDeployment

        Private Sub New()
        End Sub

        Public Shared ReadOnly Property IsNetworkDeployed As Boolean
            Get
                Return False
            End Get
        End Property

        ''' <summary>
        ''' As in the framework, asking a copy that is not network deployed for its deployment fails.
        ''' </summary>
        Public Shared ReadOnly Property CurrentDeployment As ApplicationDeployment
            Get
                Throw New InvalidOperationException("Application identity is not set.")
            End Get
        End Property

        Public ReadOnly Property CurrentVersion As Version
            Get
                Return Nothing
            End Get
        End Property

    End Class

End Namespace
