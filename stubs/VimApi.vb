' Stand-in for the VMware VI SDK's web-service proxy (namespace VimApi) and the VirtualCenter server
' behind it, which can't be had here. VimService serves inventory.xml from memory instead of calling a
' server. Only the members that Virtual MAC Tool calls and the fields it reads or sets are here; each
' VimService loads its own copy of the file, and nothing is written back to it.
Namespace VimApi

    Public Class ManagedObjectReference
        <XmlAttribute()> Public type As String
        <XmlText()> Public Value As String
    End Class

    Public Class ServiceContent
        Public rootFolder As ManagedObjectReference
        Public propertyCollector As ManagedObjectReference
        Public sessionManager As ManagedObjectReference
    End Class

    Public Class UserSession
        Public userName As String
    End Class

    Public Class PropertySpec
        Public type As String
        Public pathSet As String()
    End Class

    Public Class ObjectSpec
        Public obj As ManagedObjectReference
    End Class

    Public Class PropertyFilterSpec
        Public propSet As PropertySpec()
        Public objectSet As ObjectSpec()
    End Class

    Public Class ObjectContent
        Public obj As ManagedObjectReference
        Public propSet As DynamicProperty()
    End Class

    Public Class DynamicProperty
        Public name As String
        Public val As Object
    End Class

    Public Enum TaskInfoState
        queued
        running
        success
        [error]
    End Enum

    Public Class TaskInfo
        Public state As TaskInfoState
        Public [error] As LocalizedMethodFault
        Public entity As ManagedObjectReference
    End Class

    Public Class LocalizedMethodFault
        Public localizedMessage As String
    End Class

    <XmlInclude(GetType(VirtualEthernetCard))> _
    Public Class VirtualDevice
        Public key As Integer
        Public backing As VirtualDeviceBackingInfo
    End Class

    <XmlInclude(GetType(VirtualEthernetCardNetworkBackingInfo))> _
    Public Class VirtualDeviceBackingInfo
    End Class

    Public Class VirtualEthernetCardNetworkBackingInfo
        Inherits VirtualDeviceBackingInfo
        Public deviceName As String
    End Class

    Public Class VirtualEthernetCard
        Inherits VirtualDevice
        Public addressType As String
        Public macAddress As String
    End Class

    Public Class VirtualHardware
        <XmlElement()> Public device As VirtualDevice()
    End Class

    Public Enum VirtualDeviceConfigSpecOperation
        add
        remove
        edit
    End Enum

    Public Class VirtualDeviceConfigSpec
        Public operation As VirtualDeviceConfigSpecOperation
        Public operationSpecified As Boolean
        Public device As VirtualDevice
    End Class

    Public Class VirtualMachineConfigSpec
        Public deviceChange As VirtualDeviceConfigSpec()
    End Class

    Public Class GuestInfo
        Public hostName As String
        Public guestFullName As String
        Public ipAddress As String
        Public toolsVersion As String
        <XmlElement()> Public net As GuestNicInfo()
        <XmlElement()> Public disk As GuestDiskInfo()
    End Class

    Public Class GuestNicInfo
        Public macAddress As String
        <XmlElement()> Public ipAddress As String()
    End Class

    Public Class GuestDiskInfo
        Public diskPath As String
        Public capacity As Long
        Public freeSpace As Long
    End Class

    ' The server's side: the managed objects of inventory.xml, each field named as the property
    ' path that RetrieveProperties walks.
    Public Class ManagedObject
        <XmlAttribute()> Public id As String
    End Class

    Public Class Folder
        Inherits ManagedObject
        <XmlElement()> Public childEntity As ManagedObjectReference()
    End Class

    Public Class Datacenter
        Inherits ManagedObject
        Public vmFolder As ManagedObjectReference
    End Class

    Public Class VirtualMachine
        Inherits ManagedObject
        Public name As String
        Public config As VirtualMachineConfigInfo
        Public guest As GuestInfo
        Public resourcePool As ManagedObjectReference
    End Class

    Public Class VirtualMachineConfigInfo
        Public annotation As String
        Public hardware As VirtualHardware
    End Class

    Public Class ResourcePool
        Inherits ManagedObject
        Public summary As ResourcePoolSummary
    End Class

    Public Class ResourcePoolSummary
        Public name As String
    End Class

    Public Class Task
        Inherits ManagedObject
        Public info As TaskInfo
    End Class

    Public Class Inventory
        Public userName As String
        Public password As String
        ' What a client's check of the server's certificate finds wrong with it
        Public sslPolicyErrors As Security.SslPolicyErrors
        Public serviceContent As ServiceContent
        <XmlElement("Folder", GetType(Folder)), XmlElement("Datacenter", GetType(Datacenter)), _
         XmlElement("VirtualMachine", GetType(VirtualMachine)), XmlElement("ResourcePool", GetType(ResourcePool))> _
        Public entity As List(Of ManagedObject)
    End Class

    Public Class VimService
        Public Url As String
        Public CookieContainer As CookieContainer
        Private aInventory As Inventory
        Private aSession As UserSession

        Public Sub New()
            ' Unlike the SDK proxy, whose constructor sends nothing, this reads inventory.xml from
            ' the application folder and throws if the file is missing or malformed.
            Using aReader As New IO.StreamReader(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "inventory.xml"))
                aInventory = CType(New XmlSerializer(GetType(Inventory)).Deserialize(aReader), Inventory)
            End Using
        End Sub

        Public Function RetrieveServiceContent(ByVal _this As ManagedObjectReference) As ServiceContent
            ' _this is ignored here and in Login, Logout and RetrieveProperties, whereas the real
            ' server acts on the object it names.
            Dim aCheck As Security.RemoteCertificateValidationCallback = ServicePointManager.ServerCertificateValidationCallback

            ' The first call opens the connection, so the certificate is checked here, as the
            ' client's TLS handshake checks it.
            If If(aCheck Is Nothing, aInventory.sslPolicyErrors <> Security.SslPolicyErrors.None, Not aCheck(Me, Nothing, Nothing, aInventory.sslPolicyErrors)) Then
                Throw New WebException("Could not establish trust relationship for the SSL/TLS secure channel.", WebExceptionStatus.TrustFailure)
            End If
            Return CType(Copy(aInventory.serviceContent), ServiceContent)
        End Function

        Public Function Login(ByVal _this As ManagedObjectReference, ByVal userName As String, ByVal password As String, ByVal locale As String) As UserSession
            If userName <> aInventory.userName OrElse password <> aInventory.password Then
                Throw New Web.Services.Protocols.SoapException("Cannot complete login due to an incorrect user name or password.", Web.Services.Protocols.SoapException.ClientFaultCode)
            End If
            aSession = New UserSession
            aSession.userName = userName
            Return aSession
        End Function

        Public Sub Logout(ByVal _this As ManagedObjectReference)
            ' Only the local session is dropped; the real Logout ends the session on the server.
            aSession = Nothing
        End Sub

        Public Function RetrieveProperties(ByVal _this As ManagedObjectReference, ByVal specSet As PropertyFilterSpec()) As ObjectContent()
            Dim aResult As New List(Of ObjectContent)
            Dim aContent As ObjectContent
            Dim aProps As List(Of DynamicProperty)
            Dim aProp As DynamicProperty
            Dim value As Object

            For Each aSpec As PropertyFilterSpec In specSet
                For Each aObjSpec As ObjectSpec In aSpec.objectSet
                    aProps = New List(Of DynamicProperty)
                    For Each aPropSpec As PropertySpec In aSpec.propSet
                        For Each strPath As String In aPropSpec.pathSet
                            ' Walk the dotted path; an unset step leaves the value Nothing
                            value = Find(aObjSpec.obj)
                            For Each strName As String In strPath.Split("."c)
                                ' A name with no such field makes GetField return Nothing and this
                                ' line throw NullReferenceException, whereas the real property
                                ' collector replies with an InvalidProperty fault.
                                If value IsNot Nothing Then value = value.GetType().GetField(strName).GetValue(value)
                            Next
                            aProp = New DynamicProperty
                            aProp.name = strPath
                            aProp.val = Copy(value)
                            aProps.Add(aProp)
                        Next
                    Next
                    aContent = New ObjectContent
                    aContent.obj = aObjSpec.obj
                    aContent.propSet = aProps.ToArray()
                    aResult.Add(aContent)
                Next
            Next
            Return aResult.ToArray()
        End Function

        ' Applies each edit of a card, matched by key, and ends at once in success or error.
        Public Function ReconfigVM_Task(ByVal _this As ManagedObjectReference, ByVal spec As VirtualMachineConfigSpec) As ManagedObjectReference
            Dim aVM As VirtualMachine = CType(Find(_this), VirtualMachine)
            ' The edits go to a copy of the hardware, kept only when all of them succeed
            Dim aHardware As VirtualHardware = CType(Copy(aVM.config.hardware), VirtualHardware)
            Dim aTask As New Task
            Dim aCard As VirtualEthernetCard
            Dim intMAC As Integer

            aTask.id = "task-" & aInventory.entity.Count
            aTask.info = New TaskInfo
            aTask.info.state = TaskInfoState.success
            aTask.info.entity = _this
            For Each aChange As VirtualDeviceConfigSpec In spec.deviceChange
                aCard = CType(Copy(aChange.device), VirtualEthernetCard)
                If aCard.addressType = "assigned" Then
                    ' VirtualCenter picks assigned addresses in 00:50:56:80:00:00-00:50:56:BF:FF:FF
                    intMAC = New Random().Next(&H800000, &HC00000)
                    aCard.macAddress = String.Format("00:50:56:{0:x2}:{1:x2}:{2:x2}", intMAC >> 16, (intMAC >> 8) And &HFF, intMAC And &HFF)
                ElseIf aCard.addressType = "manual" AndAlso Not Text.RegularExpressions.Regex.IsMatch(If(aCard.macAddress, ""), "^00:50:56:[0-3][0-9A-F](:[0-9A-F]{2}){2}$", Text.RegularExpressions.RegexOptions.IgnoreCase) Then
                    aTask.info.state = TaskInfoState.error
                    aTask.info.error = New LocalizedMethodFault
                    aTask.info.error.localizedMessage = "The MAC address " & aCard.macAddress & " is invalid: a manual MAC address must lie in 00:50:56:00:00:00-00:50:56:3F:FF:FF."
                End If
                For i As Integer = 0 To aHardware.device.Length - 1
                    If aHardware.device(i).key = aCard.key Then aHardware.device(i) = aCard
                Next
            Next
            If aTask.info.state = TaskInfoState.success Then aVM.config.hardware = aHardware
            aInventory.entity.Add(aTask)
            Return New ManagedObjectReference With {.type = "Task", .Value = aTask.id}
        End Function

        Private Function Find(ByVal mor As ManagedObjectReference) As ManagedObject
            If aSession Is Nothing Then
                Throw New Web.Services.Protocols.SoapException("The session is not authenticated.", Web.Services.Protocols.SoapException.ClientFaultCode)
            End If
            ' An unknown id gives Nothing here, whereas the real server replies with a
            ' ManagedObjectNotFound fault.
            Return aInventory.entity.Find(Function(o) o.id = mor.Value)
        End Function

        ' A fresh copy of what the server holds, as a reply over the wire would be
        Private Shared Function Copy(ByVal value As Object) As Object
            Dim xs As XmlSerializer
            Dim aBuffer As New IO.MemoryStream

            If value Is Nothing Then Return Nothing
            xs = New XmlSerializer(value.GetType())
            xs.Serialize(aBuffer, value)
            aBuffer.Position = 0
            Return xs.Deserialize(aBuffer)
        End Function
    End Class
End Namespace
