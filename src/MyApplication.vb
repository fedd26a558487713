Imports System.Reflection
Imports Microsoft.VisualBasic.ApplicationServices

Namespace My

Partial Class MyApplication

    Private Sub AppStart(ByVal sender As Object, ByVal e As StartupEventArgs) Handles Me.Startup

        ' Registered in Startup, before the main form exists, so the embedded libraries load
        ' whenever normal probing fails.
        AddHandler AppDomain.CurrentDomain.AssemblyResolve, AddressOf ResolveAssembliesNewtonsoftJson
        AddHandler AppDomain.CurrentDomain.AssemblyResolve, AddressOf ResolveAssembliesAdsJumbo

    End Sub

    Private Function ResolveAssembliesNewtonsoftJson(ByVal sender As Object, ByVal e As ResolveEventArgs) As [Assembly]

        Dim asmName As New AssemblyName(e.Name)
        ' Only the simple name is compared, so any requested version gets the embedded copy.
        If asmName.Name = "Newtonsoft.Json" Then
            Return [Assembly].Load(My.Resources.Newtonsoft_Json)
        End If

        ' Nothing lets the other resolve handler try.
        Return Nothing
    End Function

    Private Function ResolveAssembliesAdsJumbo(ByVal sender As Object, ByVal e As ResolveEventArgs) As [Assembly]

        Dim asmName As New AssemblyName(e.Name)
        If asmName.Name = "AdsJumboWinForm" Then
            Return [Assembly].Load(My.Resources.AdsJumboWinForm)
        End If

        Return Nothing
    End Function

End Class

End Namespace
