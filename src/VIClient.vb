Namespace VIClient
    ' The program's connection to the VI server, through the SDK's VimService
    Public Class VIClient
        Private aService As VimService
        Private aContent As ServiceContent

        Public Sub Connect(ByVal strServer As String, ByVal strUser As String, ByVal strPassword As String)
            Dim aNewService As New VimService
            Dim aNewContent As ServiceContent
            Dim aServiceRef As New ManagedObjectReference

            aNewService.Url = "https://" + strServer + "/sdk"
            ' The cookie container keeps the session cookie that Login receives, so later calls on
            ' this service run in that session.
            aNewService.CookieContainer = New CookieContainer
            aServiceRef.type = "ServiceInstance"
            ' ServiceInstance is the fixed entry object; its content supplies the session manager
            ' used to log in and the property collector used by GetDynamicProperty.
            aServiceRef.Value = "ServiceInstance"
            aNewContent = aNewService.RetrieveServiceContent(aServiceRef)
            aNewService.Login(aNewContent.sessionManager, strUser, strPassword, Nothing)
            ' Keep the service only once login succeeds
            aService = aNewService
            aContent = aNewContent
        End Sub

        Public Function GetSession() As VimService
            Return aService
        End Function

        Public Function GetServiceContent() As ServiceContent
            Return aContent
        End Function

        ' Reads one property path of a managed object
        Public Function GetDynamicProperty(ByVal mor As ManagedObjectReference, ByVal strPath As String) As ObjectContent()
            ' Needs a prior Connect, as aService is Nothing until then. There is one filter for
            ' one object and one path, so callers read the value at (0).propSet(0).val.
            Dim aPropSpec As New PropertySpec
            Dim aObjSpec As New ObjectSpec
            Dim aFilter As New PropertyFilterSpec

            aPropSpec.type = mor.type
            aPropSpec.pathSet = New String() {strPath}
            aObjSpec.obj = mor
            aFilter.propSet = New PropertySpec() {aPropSpec}
            aFilter.objectSet = New ObjectSpec() {aObjSpec}
            Return aService.RetrieveProperties(aContent.propertyCollector, New PropertyFilterSpec() {aFilter})
        End Function

        Public Sub Disconnect()
            ' Log out only when logged in
            If Not aService Is Nothing Then
                aService.Logout(aContent.sessionManager)
                ' Clearing the field makes a second call do nothing and makes GetSession return
                ' Nothing.
                aService = Nothing
            End If
        End Sub
    End Class
End Namespace
