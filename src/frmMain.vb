' Shows a login dialog that shares one VIClient with this form, then builds a tree of every
' virtual machine found under the inventory root, with one child node per network card. Each
' node's Tag holds its state: a VMListObj for a VM node and the VirtualEthernetCard itself for a
' card node. The two MAC buttons edit that card object in place, send it in a ReconfigVM_Task, and
' poll the task's info property until it leaves the queued and running states. The report button
' walks the same tree, reads guest data for each VM and saves it as XML. FillTree runs only after
' the dialog returns OK, because every tree step calls the connected client.
Imports System.Text

Public Class frmMain
    ''' <summary>
    ''' Handed to the login dialog before it is shown, so the connection made there is the one every
    ''' handler here uses.
    ''' </summary>
    Public aClient As VIClient.VIClient

    Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Prompt for username/password/vitserver/certificate issue
        Dim dialogBox As New Form1
        ' The client must exist and be assigned to the dialog before ShowDialog, or the dialog
        ' would have nothing to connect.
        aClient = New VIClient.VIClient
        dialogBox.aClient = Me.aClient
        If dialogBox.ShowDialog() = DialogResult.OK Then
            FillTree()
        Else
            ' Closing here also raises FormClosing, so Disconnect runs on this path too.
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Runs on every close, whether or not the login dialog returned OK.
    ''' </summary>
    Private Sub frmMain_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Disconnect from VI Server
        aClient.Disconnect()
    End Sub

    ''' <summary>
    ''' Sets the selected card to the typed address, with addressType "manual". The spec is a single
    ''' edit entry that carries the tree's own card object.
    ''' </summary>
    Private Sub cmdSetMAC_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSetMAC.Click
        Dim aNIC As New VirtualEthernetCard
        Dim aVM As New VirtualMachineConfigSpec
        Dim aChangelist(0) As VirtualDeviceConfigSpec
        Dim aChange As New VirtualDeviceConfigSpec
        Dim blnUpdateVM As Boolean
        Dim strOldMACType As String
        Dim strOldMAC As String
        Dim mor_task As ManagedObjectReference
        Dim task_info As TaskInfo

        ' Setup arrays for VM modifications
        aChange.operation = VirtualDeviceConfigSpecOperation.edit
        aChange.operationSpecified = True
        aChangelist(0) = aChange
        blnUpdateVM = False

        ' Make changes to this NIC if that's what is selected
        If aNIC.GetType().IsInstanceOfType(treVMs.SelectedNode.Tag) Then
            aNIC = CType(treVMs.SelectedNode.Tag, VirtualEthernetCard)
            blnUpdateVM = True
        End If

        If blnUpdateVM Then
            ' Make copies for restore on failures
            strOldMACType = aNIC.addressType
            strOldMAC = aNIC.macAddress

            aNIC.addressType = "manual"
            aNIC.macAddress = txtNewMAC.Text
            ' aChangelist(0) is the same object as aChange, so this also sets the device on the
            ' edit entry built above.
            aChangelist(0).device = aNIC
            aVM.deviceChange = aChangelist

            ' Make VM configuration change and monitor task execution
            mor_task = aClient.GetSession.ReconfigVM_Task(CType(treVMs.SelectedNode.Parent.Tag, VMListObj).Ref, aVM)
            lblStatus.Text = "Starting Reconfigure VM Task..."
            lblStatus.Refresh()
            If IsNothing(mor_task) Then
                MsgBox("Error")
            Else
                ' GetDynamicProperty returns an array of ObjectContent. The first object's first
                ' property value is the TaskInfo.
                task_info = CType(aClient.GetDynamicProperty(mor_task, "info")(0).propSet(0).val, TaskInfo)
                ' Busy polling on the UI thread: Sleep(0) only yields, so the server is queried
                ' back to back. Only the explicit Refresh calls repaint the status label until the
                ' state is success or error.
                Do While (task_info.state = TaskInfoState.running Or task_info.state = TaskInfoState.queued)
                    Threading.Thread.Sleep(0)
                    task_info = CType(aClient.GetDynamicProperty(mor_task, "info")(0).propSet(0).val, TaskInfo)
                    lblStatus.Text = "Reconfigure VM Task Processing..."
                    lblStatus.Refresh()
                Loop
                ' The Tag already holds the new values, so on success only the text boxes change.
                If (task_info.state = TaskInfoState.success) Then
                    txtMACType.Text = aNIC.addressType
                    txtCurMAC.Text = aNIC.macAddress
                    lblStatus.Text = "Reconfigure VM Task Completed Successfully."
                ElseIf (task_info.state = TaskInfoState.error) Then
                    ' Restore VM settings
                    aNIC.addressType = strOldMACType
                    aNIC.macAddress = strOldMAC
                    lblStatus.Text = "Reconfigure VM Task Failed."
                    MsgBox("Reconfigure Task Failed:" + vbCrLf + task_info.error.localizedMessage, MsgBoxStyle.Exclamation)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same flow as cmdSetMAC_Click, but it asks the server to assign the address. The task result
    ''' carries no MAC, so on success the VM's hardware is read again to learn it.
    ''' </summary>
    Private Sub cmdDynamicMAC_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDynamicMAC.Click
        Dim aNIC As New VirtualEthernetCard
        Dim aVM As New VirtualMachineConfigSpec
        Dim aChangelist(0) As VirtualDeviceConfigSpec
        Dim aChange As New VirtualDeviceConfigSpec
        Dim blnUpdateVM As Boolean
        Dim strOldMACType As String
        Dim strOldMAC As String
        Dim mor_task As ManagedObjectReference
        Dim task_info As TaskInfo

        ' Setup arrays for VM modifications
        aChange.operation = VirtualDeviceConfigSpecOperation.edit
        aChange.operationSpecified = True
        aChangelist(0) = aChange
        blnUpdateVM = False

        If aNIC.GetType().IsInstanceOfType(treVMs.SelectedNode.Tag) Then
            aNIC = CType(treVMs.SelectedNode.Tag, VirtualEthernetCard)
            blnUpdateVM = True
        End If

        ' Make changes to this NIC if that's what is selected
        If blnUpdateVM Then
            ' Make copies for restore on failures
            strOldMACType = aNIC.addressType
            strOldMAC = aNIC.macAddress

            ' Set NIC to VC assigned MAC
            aNIC.addressType = "assigned"
            ' Clearing the address leaves the server to pick one for the "assigned" type.
            aNIC.macAddress = Nothing

            aChangelist(0).device = aNIC
            aVM.deviceChange = aChangelist

            ' Make VM configuration change and monitor task execution
            mor_task = aClient.GetSession.ReconfigVM_Task(CType(treVMs.SelectedNode.Parent.Tag, VMListObj).Ref, aVM)
            lblStatus.Text = "Starting Reconfigure VM Task..."
            lblStatus.Refresh()
            If IsNothing(mor_task) Then
                MsgBox("Error")
            Else
                task_info = CType(aClient.GetDynamicProperty(mor_task, "info")(0).propSet(0).val, TaskInfo)
                Do While (task_info.state = TaskInfoState.running Or task_info.state = TaskInfoState.queued)
                    Threading.Thread.Sleep(0)
                    task_info = CType(aClient.GetDynamicProperty(mor_task, "info")(0).propSet(0).val, TaskInfo)
                    lblStatus.Text = "Reconfigure VM Task Processing..."
                    lblStatus.Refresh()
                Loop
                If (task_info.state = TaskInfoState.success) Then
                    Dim myProp As ObjectContent()
                    Dim vHW As VirtualHardware
                    Dim vDevice As VirtualDevice
                    ' task_info.entity is the VM the task ran on. Its hardware is read fresh,
                    ' after the change.
                    myProp = aClient.GetDynamicProperty(task_info.entity, "config.hardware")
                    vHW = CType(myProp(0).propSet(0).val, VirtualHardware)
                    ' Enumerate all devices
                    For Each vDevice In vHW.device
                        ' If this NIC then get its new MAC
                        If aNIC.GetType().IsInstanceOfType(vDevice) AndAlso vDevice.key = aNIC.key Then
                            aNIC.macAddress = CType(vDevice, VirtualEthernetCard).macAddress
                        End If
                    Next
                    txtMACType.Text = aNIC.addressType
                    txtCurMAC.Text = aNIC.macAddress
                    lblStatus.Text = "Reconfigure VM Task Completed Successfully."
                ElseIf (task_info.state = TaskInfoState.error) Then
                    ' Restore VM settings
                    aNIC.addressType = strOldMACType
                    aNIC.macAddress = strOldMAC

                    lblStatus.Text = "Reconfigure VM Task Failed."
                    MsgBox("Reconfigure Task Failed:" + vbCrLf + task_info.error.localizedMessage, MsgBoxStyle.Exclamation)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Fills the right-hand panel and turns the MAC controls on only for card nodes, which is what
    ''' the button handlers rely on.
    ''' </summary>
    Private Sub treVMs_AfterSelect(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles treVMs.AfterSelect
        ' Update NIC details on the right
        Dim aNIC As New VirtualEthernetCard

        lblStatus.Text = ""

        ' Check if selected node is a VirtualEthernetCard
        If aNIC.GetType().IsInstanceOfType(e.Node.Tag) Then
            aNIC = CType(e.Node.Tag, VirtualEthernetCard)
            txtCurMAC.Text = aNIC.macAddress
            txtMACType.Text = aNIC.addressType
            txtNewMAC.Enabled = True
            cmdSetMAC.Enabled = True
            cmdDynamicMAC.Enabled = True
            lblDescription.Text = ""
        Else
            ' VM Selected, populate description
            txtMACType.Text = ""
            txtCurMAC.Text = ""
            txtNewMAC.Enabled = False
            cmdSetMAC.Enabled = False
            cmdDynamicMAC.Enabled = False
            ' Repaints the cleared fields before the remote read below, which can take a while.
            Me.Refresh()
            ' The annotation is read from the server on each selection, not cached in the node.
            lblDescription.Text = CStr(aClient.GetDynamicProperty(CType(e.Node.Tag, VMListObj).Ref, "config.annotation")(0).propSet(0).val)
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the whole tree. Every VM becomes a top-level node, however deep its folder, so the
    ''' report and the handlers see exactly two levels.
    ''' </summary>
    Private Sub FillTree()
        ' List every VM of the inventory, from the root folder down
        treVMs.Nodes.Clear()
        AddEntity(aClient.GetServiceContent.rootFolder)
    End Sub

    Private Sub AddEntity(ByVal mor As ManagedObjectReference)
        Dim aChild As ManagedObjectReference
        Dim aVMNode As TreeNode
        Dim aVMObj As VMListObj
        Dim vHW As VirtualHardware
        Dim vDevice As VirtualDevice

        ' Folders recurse into childEntity, datacenters into vmFolder, and VMs become nodes. Any
        ' other type is skipped.
        Select Case mor.type
            Case "Folder"
                For Each aChild In CType(aClient.GetDynamicProperty(mor, "childEntity")(0).propSet(0).val, ManagedObjectReference())
                    AddEntity(aChild)
                Next
            Case "Datacenter"
                AddEntity(CType(aClient.GetDynamicProperty(mor, "vmFolder")(0).propSet(0).val, ManagedObjectReference))
            Case "VirtualMachine"
                aVMObj = New VMListObj
                aVMObj.Ref = mor
                ' Kept only for the report, which reads the pool's name.
                aVMObj.ResPool = CType(aClient.GetDynamicProperty(mor, "resourcePool")(0).propSet(0).val, ManagedObjectReference)
                aVMNode = treVMs.Nodes.Add(CStr(aClient.GetDynamicProperty(mor, "name")(0).propSet(0).val))
                aVMNode.Tag = aVMObj
                ' One child per network card, its Tag the card itself
                vHW = CType(aClient.GetDynamicProperty(mor, "config.hardware")(0).propSet(0).val, VirtualHardware)
                For Each vDevice In vHW.device
                    If TypeOf vDevice Is VirtualEthernetCard Then
                        ' The node text is the backing's device name, and the Tag is the device
                        ' object from this fetch. The MAC handlers later edit and resend that same
                        ' object.
                        aVMNode.Nodes.Add(CType(vDevice.backing, VirtualEthernetCardNetworkBackingInfo).deviceName).Tag = vDevice
                    End If
                Next
        End Select
    End Sub

    Private Sub cmdReload_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdReload.Click
        FillTree()
    End Sub

    Private Sub cmdExpandAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdExpandAll.Click
        treVMs.ExpandAll()
    End Sub

    Private Sub cmdCollapseAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCollapseAll.Click
        treVMs.CollapseAll()
    End Sub

    ''' <summary>
    ''' Builds an XML report from the tree already loaded. Each VM costs two remote reads, guest and
    ''' pool name, while card data comes from the node Tags.
    ''' </summary>
    Private Sub cmdReport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdReport.Click
        Dim aVMNode, aEthernetCard As TreeNode
        Dim tmpDisk As GuestDiskInfo
        Dim tmpGuest As GuestInfo
        Dim tmpNicGuest As GuestNicInfo
        Dim tmpString As String
        Dim tmpMAC As String
        Dim tmpIP As String

        ' Set up buffer to create report
        Dim myReport As New StringBuilder
        Dim aFile As IO.FileInfo
        Dim aSFD As SaveFileDialog
        Dim writer As IO.StreamWriter
        Dim vmCount As Integer = 0

        lblStatus.Text = "Generating Report..."
        lblStatus.Refresh()

        myReport.AppendLine("<VMReport>")

        ' Enumerate all VMs
        For Each aVMNode In treVMs.Nodes
            ' Get all Guest Information
            tmpGuest = CType(aClient.GetDynamicProperty(CType(aVMNode.Tag, VMListObj).Ref, "guest")(0).propSet(0).val, GuestInfo)
            ' Get Resource Pool name
            tmpString = CStr(aClient.GetDynamicProperty(CType(aVMNode.Tag, VMListObj).ResPool, "summary.name")(0).propSet(0).val)

            ' Add VM information(based on free flowing text)
            myReport.Append("<VirtualMachine><Name>").Append(Security.SecurityElement.Escape(aVMNode.Text)).AppendLine("</Name>")
            myReport.Append("<Hostname>").Append(Security.SecurityElement.Escape(tmpGuest.hostName)).AppendLine("</Hostname>")
            myReport.Append("<OS>").Append(Security.SecurityElement.Escape(tmpGuest.guestFullName)).AppendLine("</OS>")
            myReport.Append("<ResourcePool>").Append(Security.SecurityElement.Escape(tmpString)).AppendLine("</ResourcePool>")
            myReport.Append("<PrimaryIP>").Append(tmpGuest.ipAddress).AppendLine("</PrimaryIP>")
            myReport.Append("<VMToolVersion>").Append(tmpGuest.toolsVersion).AppendLine("</VMToolVersion>")

            ' Loop through NICs
            For Each aEthernetCard In aVMNode.Nodes
                ' Add NIC information (based on free flowing text)
                myReport.Append("<VirtualNIC><Network>").Append(Security.SecurityElement.Escape(aEthernetCard.Text)).AppendLine("</Network>")
                myReport.Append("<MACType>").Append(CType(aEthernetCard.Tag, VirtualEthernetCard).addressType).AppendLine("</MACType>")
                tmpMAC = CType(aEthernetCard.Tag, VirtualEthernetCard).macAddress
                tmpIP = ""
                ' Find matching IP Address
                If Not tmpGuest.net Is Nothing Then
                    For Each tmpNicGuest In tmpGuest.net
                        If tmpMAC = tmpNicGuest.macAddress Then
                            If Not tmpNicGuest.ipAddress Is Nothing Then
                                tmpIP = tmpNicGuest.ipAddress(0)
                            End If
                        End If
                    Next
                End If
                myReport.Append("<MAC>").Append(tmpMAC).AppendLine("</MAC>")
                myReport.Append("<IP>").Append(tmpIP).AppendLine("</IP></VirtualNIC>")
            Next

            ' A guest with no disk data adds no VirtualDisk element.
            If Not tmpGuest.disk Is Nothing Then
                For Each tmpDisk In tmpGuest.disk
                    myReport.Append("<VirtualDisk><Path>").Append(Security.SecurityElement.Escape(tmpDisk.diskPath)).AppendLine("</Path>")
                    myReport.Append("<Capacity>").Append(tmpDisk.capacity).AppendLine("</Capacity>")
                    myReport.Append("<FreeSpace>").Append(tmpDisk.freeSpace).AppendLine("</FreeSpace></VirtualDisk>")
                Next
            End If
            myReport.AppendLine("</VirtualMachine>")

            vmCount += 1    ' Increment for percent complete
            ' For example, 3 of 4 VMs gives 3 / 4 * 100 = 75, shown as "75%". With no VMs the loop
            ' never runs, so the division is never reached.
            lblStatus.Text = String.Format("Generating Report...  {0:##}%", vmCount / treVMs.Nodes.Count * 100)
            lblStatus.Refresh()
        Next
        myReport.AppendLine("</VMReport>")

        lblStatus.Text = "Report Complete."
        lblStatus.Refresh()

        ' Save report
        aSFD = New SaveFileDialog
        aSFD.Filter = "XML files (*.xml)|*.xml|All files (*.*)|*.*"
        aSFD.FilterIndex = 1
        ' The report is already built, so cancelling the dialog simply discards it.
        If aSFD.ShowDialog() = DialogResult.OK Then
            ' Check for overwrite (should check permissions)
            aFile = New IO.FileInfo(aSFD.FileName)
            If aFile.Exists Then
                ' An existing file is deleted before CreateText writes the new one.
                aFile.Delete()
            End If
            ' CreateText will create the new file
            writer = aFile.CreateText()
            ' Finally closes the writer even if Write throws, so the file handle is released.
            Try
                writer.Write(myReport.ToString)
            Finally
                writer.Close()
            End Try
        End If
    End Sub
End Class
