' At startup, two AssemblyResolve handlers are attached so that two libraries stored as resource
' bytes are loaded from memory when the runtime cannot find them. Each handler answers only for
' its own simple name and returns Nothing otherwise.
Imports System.Reflection
Imports Microsoft.VisualBasic.ApplicationServices

Namespace My

Partial Class MyApplication

    ' The runtime may ask more than once: each library is loaded once and that copy handed back.
    Private newtonsoftJsonAssembly As [Assembly]
    Private adsJumboAssembly As [Assembly]

    Private Sub AppStart(ByVal sender As Object, ByVal e As StartupEventArgs) Handles Me.Startup

        ' Registration has to happen before either library is first needed, or that load fails
        ' with no handler to resolve it.
        AddHandler AppDomain.CurrentDomain.AssemblyResolve, AddressOf ResolveAssembliesNewtonsoftJson
        AddHandler AppDomain.CurrentDomain.AssemblyResolve, AddressOf ResolveAssembliesAdsJumbo

    End Sub

    Private Function ResolveAssembliesNewtonsoftJson(ByVal sender As Object, ByVal e As ResolveEventArgs) As [Assembly]

        ' Parsing the display name keeps only the simple name, so any requested version or token
        ' matches.
        Dim asmName As New AssemblyName(e.Name)
        If asmName.Name = "Newtonsoft.Json" Then
            If newtonsoftJsonAssembly Is Nothing Then newtonsoftJsonAssembly = [Assembly].Load(My.Resources.Newtonsoft_Json)
            Return newtonsoftJsonAssembly
        End If

        ' Nothing tells the runtime this handler declines, leaving the request to the other
        ' handler.
        Return Nothing
    End Function

    Private Function ResolveAssembliesAdsJumbo(ByVal sender As Object, ByVal e As ResolveEventArgs) As [Assembly]

        Dim asmName As New AssemblyName(e.Name)
        If asmName.Name = "AdsJumboWinForm" Then
            If adsJumboAssembly Is Nothing Then adsJumboAssembly = [Assembly].Load(My.Resources.AdsJumboWinForm)
            Return adsJumboAssembly
        End If

        Return Nothing
    End Function

End Class

End Namespace
