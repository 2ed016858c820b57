Imports System.IO
Imports System.Reflection
Imports System.Threading
Imports Xunit

''' <summary>
''' The server stand-in run as a process: its printed lines are collected and a line can be typed
''' at its console.
''' </summary>
Public Class cServerProcess
    Implements IDisposable

    ''' <summary>
    ''' Lines arrive on a thread other than the test thread, so every read and write takes the lock
    ''' on this list.
    ''' </summary>
    Private lines As New List(Of String)
    Private process As Process

    ''' <summary>
    ''' The mode is passed as server.exe's argument; the tests use all, admin and record.
    ''' </summary>
    Public Sub New(Optional ByVal mode As String = "all")
        process = New Process
        ' mono runs server.exe from the test binaries folder; redirected input lets Push type
        ' lines, and redirected output feeds the line list.
        process.StartInfo = New ProcessStartInfo("mono", "server.exe " & mode) With {.UseShellExecute = False, .RedirectStandardInput = True, .RedirectStandardOutput = True, .WorkingDirectory = AppDomain.CurrentDomain.BaseDirectory}
        AddHandler process.OutputDataReceived, Sub(sender, e)
                                                   SyncLock lines
                                                       ' Data is Nothing when the output stream closes, and
                                                       ' is not stored.
                                                       If e.Data IsNot Nothing Then lines.Add(e.Data)
                                                   End SyncLock
                                               End Sub
        process.Start()
        ' The handler is attached before Start and reading begins after it, so no early line is
        ' missed.
        process.BeginOutputReadLine()
        ' The constructor returns once the process has printed ready, or after Pump's default 8000
        ' ms.
        cHost.Pump(Function() Printed("ready"))
    End Sub

    Public Function Printed(ByVal text As String) As Boolean
        SyncLock lines
            ' Matches a substring of any line printed so far, so a line printed earlier still
            ' counts.
            Return lines.Exists(Function(line) line.Contains(text))
        End SyncLock
    End Function

    Public Function Output() As String
        SyncLock lines
            Return String.Join(Environment.NewLine, lines)
        End SyncLock
    End Function

    Public Sub Push(ByVal line As String)
        process.StandardInput.WriteLine(line)
        process.StandardInput.Flush()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The process is killed only if it is still running; waiting for its exit keeps the next
        ' test from starting while it is still ending.
        If Not process.HasExited Then process.Kill()
        process.WaitForExit()
    End Sub
End Class

''' <summary>
''' One shown fObserver, pumped on the test thread, with its private members reached by name.
''' Message boxes are answered (Yes) and their texts kept in Messages.
''' </summary>
Public Class cHost
    Implements IDisposable

    ''' <summary>
    ''' Shared by every host and test; each new cHost clears it.
    ''' </summary>
    Public Shared Messages As New List(Of String)
    ''' <summary>
    ''' The reply answerer_Tick gives to the next box; each new cHost sets it back to Yes.
    ''' </summary>
    Public Shared Answer As DialogResult = DialogResult.Yes
    Public Form As fObserver
    Private Shared WithEvents answerer As System.Windows.Forms.Timer

    Public Sub New()
        ' Resets the mMain globals an earlier test may have changed, so each host starts with no
        ' session, no commander and fresh server and commander arrays.
        mMain.madministratordataset = New cMAdministratorDataSet
        mMain.serverids = New Short() {}
        ReDim mMain.servers(9998)
        ReDim mMain.commanders(9998)
        mMain.maincommander = Nothing
        mMain.mainopened = False
        mMain.globaluserid = 0
        Messages.Clear()
        Answer = DialogResult.Yes
        ' Created once and shared; a Windows Forms timer ticks only while a message loop runs,
        ' which here means inside Pump or a modal box.
        If answerer Is Nothing Then answerer = New System.Windows.Forms.Timer With {.Interval = 50, .Enabled = True}
        Form = New fObserver
        Form.Show()
        ' The constructor returns only once the window is shown.
        Pump(Function() Form.Visible)
    End Sub

    Private Shared Sub answerer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles answerer.Tick
        For Each open As Form In Application.OpenForms
            ' A box is recognised by the type name MessageBoxForm, and its text is read from that
            ' type's non-public msgbox_text field.
            If open.GetType.Name = "MessageBoxForm" Then
                Messages.Add(CStr(open.GetType.GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(open)))
                open.DialogResult = Answer
                ' At most one box is answered per tick, so nested boxes are answered on later
                ' ticks.
                Exit For
            End If
        Next
    End Sub

    ''' <summary>Runs the message loop until the condition holds; False after the timeout.</summary>
    Public Shared Function Pump(ByVal condition As Func(Of Boolean), Optional ByVal milliseconds As Integer = 8000) As Boolean
        Dim deadline As Date = Date.Now.AddMilliseconds(milliseconds)
        Do
            ' The condition is checked after DoEvents, so it runs at least once even with a
            ' timeout of 0; with the 8000 ms default and 10 ms sleeps that is at most about 800
            ' rounds.
            Application.DoEvents()
            If condition() Then Return True
            Thread.Sleep(10)
        Loop While Date.Now < deadline
        Return False
    End Function

    Public Shared Sub Wait(ByVal milliseconds As Integer)
        ' The condition never holds, so this pumps for the whole time.
        Pump(Function() False, milliseconds)
    End Sub

    ''' <summary>A key as the message loop hands it on: PreProcessMessage first (the dialog keys),
    ''' then, unless that took it, the control's WndProc, which raises KeyDown or KeyUp.</summary>
    Public Shared Sub Press(ByVal target As Control, ByVal key As Keys, Optional ByVal release As Boolean = False)
        ' &H100 and &H101 are WM_KEYDOWN and WM_KEYUP, and the key code travels in wParam.
        Dim msg As Message = Message.Create(target.Handle, If(release, &H101, &H100), New IntPtr(key), IntPtr.Zero)
        ' WndProc is protected, so it is reached by reflection through CallOn.
        If Not target.PreProcessMessage(msg) Then CallOn(target, "WndProc", msg)
    End Sub

    ''' <summary>The 16-bit samples the device stand-in played since the given file length.</summary>
    Public Shared Function Played(ByVal since As Long) As Short()
        Dim bytes() As Byte = File.ReadAllBytes(Environment.GetEnvironmentVariable("COREDLL_WAVEOUT_FILE"))
        ' since is a byte length taken earlier with PcmLength. For example, with a 1000-byte file
        ' and since = 200, this gives 400 samples and copies 800 bytes; an odd last byte is
        ' dropped.
        Dim samples((bytes.Length - since) \ 2 - 1) As Short
        Buffer.BlockCopy(bytes, CInt(since), samples, 0, samples.Length * 2)
        Return samples
    End Function

    Public Shared Function PcmLength() As Long
        Dim info As New FileInfo(Environment.GetEnvironmentVariable("COREDLL_WAVEOUT_FILE"))
        ' Returns 0 before the file exists, so a length can be taken before anything has played.
        Return If(info.Exists, info.Length, 0)
    End Function

    Public Function Member(ByVal name As String) As Object
        Return [Get](Form, name)
    End Function

    Public Shared Function [Get](ByVal target As Object, ByVal name As String) As Object
        Dim flags As BindingFlags = BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Instance
        Dim type As Type = target.GetType
        ' DeclaredOnly combined with the walk up BaseType finds private members of base classes
        ' too; at each level a property wins over a field of the same name. If nothing matches,
        ' MissingMemberException is thrown.
        While type IsNot Nothing
            Dim p As PropertyInfo = type.GetProperty(name, flags Or BindingFlags.DeclaredOnly)
            If p IsNot Nothing Then Return p.GetValue(target, Nothing)
            Dim f As FieldInfo = type.GetField(name, flags Or BindingFlags.DeclaredOnly)
            If f IsNot Nothing Then Return f.GetValue(target)
            type = type.BaseType
        End While
        Throw New MissingMemberException(name)
    End Function

    Public Function [Call](ByVal name As String, ByVal ParamArray args() As Object) As Object
        Return CallOn(Form, name, args)
    End Function

    Public Shared Function CallOn(ByVal target As Object, ByVal name As String, ByVal ParamArray args() As Object) As Object
        Dim type As Type = target.GetType
        While type IsNot Nothing
            For Each m As MethodInfo In type.GetMethods(BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Instance Or BindingFlags.DeclaredOnly)
                ' Picks the first method GetMethods returns with this name and argument count,
                ' starting at the most derived type; argument types are not compared, so Invoke
                ' throws if an overload of the same arity is hit with the wrong types.
                If m.Name = name AndAlso m.GetParameters.Length = args.Length Then Return m.Invoke(target, args)
            Next
            type = type.BaseType
        End While
        Throw New MissingMethodException(name)
    End Function

    Public Function Control(ByVal name As String) As Control
        Return CType(Member(name), Control)
    End Function

    ''' <summary>Chooses English and signs in as a user would; True once the list shows.</summary>
    Public Function SignIn(ByVal user As String, ByVal password As String, Optional ByVal server As String = "127.0.0.1") As Boolean
        [Call]("selectlanguage", 0)
        Control("TextBox1").Text = user
        Control("TextBox2").Text = password
        Control("TextBox3").Text = server
        CType(Control("Button1"), Button).PerformClick()
        ' Or evaluates both sides; True means either the list showed (signed in) or the button
        ' came back (refused), and False means neither happened before the timeout.
        Return Pump(Function() Control("panellist").Visible Or Control("Button1").Enabled)
    End Function

    ''' <summary>A new window signed in as user (password = name), its tree showing count devices.</summary>
    Public Shared Function SignedIn(ByVal user As String, ByVal count As Integer) As cHost
        Dim host As New cHost
        ' The password is the user name itself.
        Assert.True(host.SignIn(user, user))
        Assert.True(host.WaitForDevices(count))
        Return host
    End Function

    ''' <summary>Selects the device and opens Live; returns the viewer once its first frame is laid out.</summary>
    Public Function OpenLive(ByVal tag As Integer) As ucLiveViewer2
        SelectDevice(tag)
        ' Arguments 1 and 0 select the Live contents.
        [Call]("selectcontents", 1, 0)
        Dim viewer As ucLiveViewer2 = CType(Member("UcLiveViewer21"), ucLiveViewer2)
        ' Waits until the viewer reports MediaStatus 2 and its nativesizeflag field is 1.
        Assert.True(Pump(Function() viewer.MediaStatus = 2 AndAlso CBool([Get](viewer, "nativesizeflag") = 1)))
        Return viewer
    End Function

    Public Function Tree() As TreeView
        Return CType(Control("TreeView1"), TreeView)
    End Function

    ''' <summary>Waits until the tree shows the devices of every connected server.</summary>
    Public Function WaitForDevices(ByVal count As Integer) As Boolean
        ' Sums the child nodes of every server node and requires exactly count, so a larger total
        ' keeps waiting until the timeout.
        Return Pump(Function()
                        Dim devices As Integer = 0
                        For Each node As TreeNode In Tree().Nodes
                            devices += node.Nodes.Count
                        Next
                        Return devices = count
                    End Function)
    End Function

    ''' <summary>Selects the device node with the given tag (server id * 1000 + device id).</summary>
    Public Sub SelectDevice(ByVal tag As Integer)
        For Each server As TreeNode In Tree().Nodes
            For Each device As TreeNode In server.Nodes
                ' The search does not stop at a match, so the last matching node ends up selected;
                ' with no match, the selection is left unchanged.
                If CInt(device.Tag) = tag Then
                    server.Expand()
                    Tree().SelectedNode = device
                End If
            Next
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Closes the form, waits up to 3000 ms for it to hide, then disposes it.
        Form.Close()
        Pump(Function() Not Form.Visible, 3000)
        Form.Dispose()
    End Sub
End Class
