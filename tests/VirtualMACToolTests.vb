' Each test shows frmMain as the program does, logs in to the VirtualCenter stand-in and answers the
' dialogs that open on a timer, as a user would.
Public Class VirtualMACToolTests
    Implements IDisposable
    ''' <summary>
    ''' A Windows Forms timer ticks on the UI thread even while a modal dialog runs its own message
    ''' loop, so it can answer dialogs that block the test.
    ''' </summary>
    Private WithEvents aTimer As New Timer With {.Interval = 100}
    ' Passwords for the login dialog, one a try; when none are left, Cancel
    Private Passwords As New Queue(Of String)
    ' Answers to the certificate prompt, one a try
    Private Trusts As New Queue(Of Boolean)
    ''' <summary>
    ''' Holds the text of each message box, in the order shown; xUnit makes a new instance per test,
    ''' so this list starts empty every time.
    ''' </summary>
    Private Messages As New List(Of String)
    Private strSaveAs As String

    Private Sub aTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles aTimer.Tick
        ' Answer only the dialog on top
        Dim aForm As Form = Application.OpenForms.Cast(Of Form)().Last()
        ' Each branch handles one kind of top form; any other form is left alone until a later
        ' tick.
        Dim aLogin As Form1 = TryCast(aForm, Form1)

        If aLogin IsNot Nothing AndAlso Passwords.Count = 0 Then
            aLogin.cmdCancel.PerformClick()
        ElseIf aLogin IsNot Nothing Then
            aLogin.txtServer.Text = "localhost"
            aLogin.txtUserName.Text = "administrator"
            aLogin.txtPassword.Text = Passwords.Dequeue()
            ' Clicked after this tick, so that the timer answers the dialogs the click opens
            aLogin.BeginInvoke(New MethodInvoker(AddressOf aLogin.cmdOK.PerformClick))
        ElseIf aForm.GetType().Name = "MessageBoxForm" Then
            ' The box's text is read by reflection from the private field msgbox_text, which ties
            ' this branch to the Windows Forms implementation in use.
            Messages.Add(CStr(aForm.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(aForm)))
            ' Only the certificate prompt takes a Trusts answer, and an empty queue makes Dequeue
            ' throw, so tests enqueue one answer per expected prompt; every other box is closed
            ' with No.
            If Messages.Last().StartsWith("The server's certificate") AndAlso Trusts.Dequeue() Then
                aForm.DialogResult = DialogResult.Yes
            Else
                aForm.DialogResult = DialogResult.No
            End If
        ElseIf aForm.Text = "Save As" Then
            ' The file-name box is taken to be the first combo box with empty text, searched among
            ' nested controls.
            AllControls(aForm).OfType(Of ComboBox)().First(Function(c) c.Text = "").Text = strSaveAs
            AllControls(aForm).OfType(Of Button)().First(Function(c) c.Text = "Save").PerformClick()
        End If
    End Sub

    ' Stops the timer when the test ends
    Public Sub Dispose() Implements IDisposable.Dispose
        aTimer.Dispose()
    End Sub

    Private Shared Function AllControls(ByVal aParent As Control) As IEnumerable(Of Control)
        ' Yields each control's descendants before the control itself, at every depth.
        Return aParent.Controls.Cast(Of Control)().SelectMany(Function(c) AllControls(c).Concat({c}))
    End Function

    ' Shows the main window and logs in with the right password
    Private Function LogIn() As frmMain
        Dim frm As New frmMain

        ' One password and one trust answer cover a single prompt-and-login round, which is enough
        ' when the certificate and password are accepted at once.
        Passwords.Enqueue("vmware")
        Trusts.Enqueue(True)
        aTimer.Start()
        frm.Show()
        Return frm
    End Function

    Private Function Card(ByVal frm As frmMain, ByVal strVM As String, ByVal intCard As Integer) As TreeNode
        ' Takes the first top-level node with that VM's name and then its child at intCard; it
        ' throws when either is missing.
        Return frm.treVMs.Nodes.Cast(Of TreeNode)().First(Function(n) n.Text = strVM).Nodes(intCard)
    End Function

    ' The card with the node's key as the server holds it now
    Private Function ServerCard(ByVal frm As frmMain, ByVal aNode As TreeNode) As VirtualEthernetCard
        ' Reads config.hardware afresh from the server instead of from the node's Tag, so the test
        ' compares the form's view with what was stored.
        Dim vHW As VirtualHardware = CType(frm.aClient.GetDynamicProperty(CType(aNode.Parent.Tag, VMListObj).Ref, "config.hardware")(0).propSet(0).val, VirtualHardware)
        Return CType(vHW.device.First(Function(d) d.key = CType(aNode.Tag, VirtualDevice).key), VirtualEthernetCard)
    End Function

    <Fact()> _
    Public Sub LogInAfterRefusalsThenBrowseAndLogOutOnClose()
        Dim frm As New frmMain

        ' Distrust the certificate, then a wrong password, then the right one
        Passwords = New Queue(Of String)({"vmware", "wrong", "vmware"})
        Trusts = New Queue(Of Boolean)({False, True, True})
        aTimer.Start()
        frm.Show()
        ' Five boxes: try 1 gives the prompt, answered No, and the trust failure; try 2 gives the
        ' prompt and the bad-password error; try 3 gives only the prompt, since each Connect makes
        ' a new service that checks the certificate again.
        Assert.Equal(5, Messages.Count)
        Assert.Contains("RemoteCertificateChainErrors", Messages(0))
        Assert.Contains("trust relationship", Messages(1))
        Assert.Equal("Cannot complete login due to an incorrect user name or password.", Messages(3))

        frm.cmdReload.PerformClick()
        Assert.Equal({"web01", "db01", "test01"}, frm.treVMs.Nodes.Cast(Of TreeNode)().Select(Function(n) n.Text))
        Assert.Equal({"VM Network", "Backup Network"}, frm.treVMs.Nodes(0).Nodes.Cast(Of TreeNode)().Select(Function(n) n.Text))
        Assert.Equal("Test Network", frm.treVMs.Nodes(2).Nodes(0).Text)

        frm.Close()
        ' Closing the main window has to log out, which leaves GetSession returning Nothing.
        Assert.Null(frm.aClient.GetSession())
    End Sub

    <Fact()> _
    Public Sub CancelClosesWithoutFillingTheTree()
        Dim frm As New frmMain

        ' Passwords is empty, so the timer cancels the login and the main window ends up disposed
        ' before any tree is filled.
        aTimer.Start()
        frm.Show()
        Assert.True(frm.IsDisposed)
        Assert.Equal(0, frm.treVMs.Nodes.Count)
    End Sub

    <Fact()> _
    Public Sub SelectingShowsAnnotationOrCard()
        Dim frm As frmMain = LogIn()

        frm.treVMs.SelectedNode = frm.treVMs.Nodes(1)
        Assert.Equal("Database server", frm.lblDescription.Text)
        ' Selecting a VM rather than a card leaves Set MAC disabled.
        Assert.False(frm.cmdSetMAC.Enabled)

        frm.treVMs.SelectedNode = Card(frm, "web01", 1)
        Assert.Equal("assigned", frm.txtMACType.Text)
        Assert.Equal("00:50:56:8a:11:22", frm.txtCurMAC.Text)
        Assert.True(frm.cmdSetMAC.Enabled And frm.cmdDynamicMAC.Enabled)
        frm.Close()
    End Sub

    <Fact()> _
    Public Sub ManualMACIsSetAndARefusedOneKeepsTheOldValues()
        Dim frm As frmMain = LogIn()
        Dim aNode As TreeNode = Card(frm, "web01", 0)

        frm.treVMs.SelectedNode = aNode
        frm.txtNewMAC.Text = "00:50:56:12:34:56"
        frm.cmdSetMAC.PerformClick()
        Assert.Equal("00:50:56:12:34:56", frm.txtCurMAC.Text)
        Assert.Equal("00:50:56:12:34:56", ServerCard(frm, aNode).macAddress)

        ' Outside the static range, on an assigned card
        aNode = Card(frm, "web01", 1)
        frm.treVMs.SelectedNode = aNode
        ' A fourth byte of 80 fails the [0-3] check of the manual range, so the task fails and the
        ' form shows its error, while the Tag and the server keep the assigned address.
        frm.txtNewMAC.Text = "00:50:56:80:00:01"
        frm.cmdSetMAC.PerformClick()
        Assert.StartsWith("Reconfigure Task Failed:", Messages.Last())
        Assert.Contains("00:50:56:80:00:01", Messages.Last())
        Assert.Equal("assigned", CType(aNode.Tag, VirtualEthernetCard).addressType)
        Assert.Equal("00:50:56:8a:11:22", CType(aNode.Tag, VirtualEthernetCard).macAddress)
        Assert.Equal("00:50:56:8a:11:22", ServerCard(frm, aNode).macAddress)
        frm.Close()
    End Sub

    <Fact()> _
    Public Sub AssignedMACIsPickedByTheServer()
        Dim frm As frmMain = LogIn()
        Dim aNode As TreeNode = Card(frm, "test01", 0)

        frm.treVMs.SelectedNode = aNode
        frm.cmdDynamicMAC.PerformClick()
        Assert.Equal("assigned", frm.txtMACType.Text)
        Assert.Matches("^00:50:56:[89ab][0-9a-f]:[0-9a-f]{2}:[0-9a-f]{2}$", frm.txtCurMAC.Text)
        Assert.Equal(ServerCard(frm, aNode).macAddress, frm.txtCurMAC.Text)
        frm.Close()
    End Sub

    <Fact()> _
    Public Sub ReportIsWrittenToTheChosenFile()
        Dim frm As frmMain = LogIn()
        Dim aReport As XDocument
        Dim aVM As XElement

        ' A unique temp name keeps runs from clashing; the timer types it in when cmdReport opens
        ' Save As.
        strSaveAs = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString() + ".xml")
        frm.cmdReport.PerformClick()
        aReport = XDocument.Load(strSaveAs)
        IO.File.Delete(strSaveAs)
        Assert.Equal(3, aReport.Root.Elements("VirtualMachine").Count())
        aVM = aReport.Root.Elements("VirtualMachine").First(Function(v) v.Element("Name").Value = "test01")
        Assert.Equal("Test & QA", aVM.Element("ResourcePool").Value)
        aVM = aReport.Root.Elements("VirtualMachine").First()
        ' The NIC is matched by its MAC, which checks that the report pairs that NIC with its
        ' guest IP address.
        Assert.Equal("10.0.5.21", aVM.Elements("VirtualNIC").First(Function(n) n.Element("MAC").Value = "00:50:56:8a:11:22").Element("IP").Value)
        Assert.Equal("C:\", aVM.Element("VirtualDisk").Element("Path").Value)
        frm.Close()
    End Sub
End Class
