' Stand-in for System.Deployment.Application.ApplicationDeployment off Windows (Mono's System.Deployment
' lacks it): the program runs from a folder, never installed by ClickOnce.

Namespace Global.System.Deployment.Application

    Public NotInheritable Class ApplicationDeployment
        Public Shared ReadOnly Property IsNetworkDeployed As Boolean = False
    End Class

End Namespace
