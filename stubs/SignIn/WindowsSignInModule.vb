' Stands in for IIS Windows authentication, which is not rebuilt here: every request is signed in as the
' Windows account (DOMAIN\name) that the web.config setting WindowsSignInAccount names.
Imports System.Configuration
Imports System.Security.Principal
Imports System.Web

Namespace SignInStandIn

    Public Class WindowsSignInModule
        Implements IHttpModule

        Public Sub Init(ByVal app As HttpApplication) Implements IHttpModule.Init
            AddHandler app.AuthenticateRequest,
                Sub(sender As Object, e As EventArgs)
                    Dim identity As New GenericIdentity(ConfigurationManager.AppSettings("WindowsSignInAccount"), "Negotiate")
                    app.Context.User = New GenericPrincipal(identity, New String() {})
                End Sub
        End Sub

        Public Sub Dispose() Implements IHttpModule.Dispose
        End Sub

    End Class

End Namespace
