Partial Public Class fObserver
    Inherits System.Windows.Forms.Form


#Region "Private variables"
    ''' <summary>
    ''' Button1_Click sets loginusername and loginpassword from the login panel.
    ''' mainconnectedinvoked later reads them into the login command. They keep the last attempt's
    ''' values until the next click overwrites them.
    ''' </summary>
    Private loginusername As String
    Private loginpassword As String
    ''' <summary>
    ''' Holds the trimmed server name that Button1_Click hands to Connect. No other code in this
    ''' file reads it.
    ''' </summary>
    Private loginserver As String
    ''' <summary>
    ''' mainconnectedinvoked fills this from maincommander.RemoteAddress after the login command is
    ''' sent. Before the first successful connect it keeps the String default, Nothing.
    ''' </summary>
    Private loginip As String

    ''' <summary>
    ''' The main*handler methods pass these delegates to BeginInvoke. The arguments passed there
    ''' must match each delegate's parameters in count and order. For example,
    ''' mainconnectedeventhandler receives only result and servercontext, which matches
    ''' mainconnectedinvoked.
    ''' </summary>
    Private mainconnectedeventhandler As mMain.ConnectStatusEventHandler
    Private maindisconnectedeventhandler As mMain.DisconnectedEventHandler
    Private maincommandeventhandler As mMain.CommandEventHandler

    ''' <summary>
    ''' These are posted by the server*handler methods in the same way. serverconnectedeventhandler
    ''' is posted only for negative connect results.
    ''' </summary>
    Private serverconnectedeventhandler As mMain.ConnectStatusEventHandler
    Private serverdisconnectedeventhandler As mMain.DisconnectedEventHandler
    Private servercommandeventhandler As mMain.CommandEventHandler

#End Region

    ''' <summary>
    ''' loadtexts adds the loading node to TreeView1, and other code in the class reads the node's
    ''' Tag.
    ''' </summary>
    Friend WithEvents TreeView1 As System.Windows.Forms.TreeView
    Friend WithEvents menuitemlive As System.Windows.Forms.MenuItem
    Friend WithEvents menuitemlist As System.Windows.Forms.MenuItem
    Friend WithEvents menuitemfull As System.Windows.Forms.MenuItem
    Friend WithEvents menuitemsetup As System.Windows.Forms.MenuItem
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents RadioButton2 As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton1 As System.Windows.Forms.RadioButton
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents CheckBox3 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox2 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox1 As System.Windows.Forms.CheckBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents menuitemrecord As System.Windows.Forms.MenuItem
    Friend WithEvents LinkLabel1 As System.Windows.Forms.LinkLabel

    ''' <summary>
    ''' globallanguage 0 selects English and 1 Czech. Any other value leaves the designer texts in
    ''' place.
    ''' </summary>
    Private Sub loadtexts()
        ' The two Case branches set the same controls in the same order, each from its own
        ' resource set. A control added to one branch needs its matching line in the other, or it
        ' keeps its designer text in that language.
        Select Case mMain.globallanguage
            Case 0
                Me.Label4.Text = My.Resources.textEN.loginpanelinfo
                Me.Label3.Text = My.Resources.textEN.loginpanelusername
                Me.Label5.Text = My.Resources.textEN.loginpanelpassword
                Me.Label6.Text = My.Resources.textEN.loginpanelserver
                Me.Button1.Text = My.Resources.textEN.loginpanelenter

                Me.menuitemlist.Text = My.Resources.textEN.menuitemlist
                Me.menuitemlive.Text = My.Resources.textEN.menuitemlive
                Me.menuitemfull.Text = My.Resources.textEN.menuitemfull
                Me.menuitemsetup.Text = My.Resources.textEN.menuitemsetup

                ' Label9 reuses the menuitemsetup string in both languages, so the setup panel
                ' heading and the menu entry show the same text.
                Me.Label9.Text = My.Resources.textEN.menuitemsetup
                Me.Button2.Text = My.Resources.textEN.setupapply
                Me.TabPage1.Text = My.Resources.textEN.setuptabvideo
                Me.Label10.Text = My.Resources.textEN.setupvideoframerate
                Me.RadioButton1.Text = My.Resources.textEN.setupvideoframeratesecondary
                Me.RadioButton2.Text = My.Resources.textEN.setupvideoframeratecustom
                Me.Label11.Text = My.Resources.textEN.setupvideorendering
                Me.CheckBox1.Text = My.Resources.textEN.setupvideoaspectratio
                Me.CheckBox2.Text = My.Resources.textEN.setupvideoupsampling
                Me.CheckBox3.Text = My.Resources.textEN.setupvideoforcedigitalzoom

                Me.menuitemrecord.Text = My.Resources.textEN.menuitemrecord
                Me.LinkLabel2.Text = My.Resources.textEN.recordmoveback
                Me.LinkLabel1.Text = My.Resources.textEN.recordmoveoverview

                Me.TabPage2.Text = My.Resources.textEN.setuptabpaths
                Me.Label14.Text = My.Resources.textEN.setuppathssnapshots

                Me.menuitemclose.Text = My.Resources.textEN.menuitemclose

            Case 1
                Me.Label4.Text = My.Resources.textCZ.loginpanelinfo
                Me.Label3.Text = My.Resources.textCZ.loginpanelusername
                Me.Label5.Text = My.Resources.textCZ.loginpanelpassword
                Me.Label6.Text = My.Resources.textCZ.loginpanelserver
                Me.Button1.Text = My.Resources.textCZ.loginpanelenter

                Me.menuitemlist.Text = My.Resources.textCZ.menuitemlist
                Me.menuitemlive.Text = My.Resources.textCZ.menuitemlive
                Me.menuitemfull.Text = My.Resources.textCZ.menuitemfull
                Me.menuitemsetup.Text = My.Resources.textCZ.menuitemsetup

                Me.Label9.Text = My.Resources.textCZ.menuitemsetup
                Me.Button2.Text = My.Resources.textCZ.setupapply
                Me.TabPage1.Text = My.Resources.textCZ.setuptabvideo
                Me.Label10.Text = My.Resources.textCZ.setupvideoframerate
                Me.RadioButton1.Text = My.Resources.textCZ.setupvideoframeratesecondary
                Me.RadioButton2.Text = My.Resources.textCZ.setupvideoframeratecustom
                Me.Label11.Text = My.Resources.textCZ.setupvideorendering
                Me.CheckBox1.Text = My.Resources.textCZ.setupvideoaspectratio
                Me.CheckBox2.Text = My.Resources.textCZ.setupvideoupsampling
                Me.CheckBox3.Text = My.Resources.textCZ.setupvideoforcedigitalzoom

                Me.menuitemrecord.Text = My.Resources.textCZ.menuitemrecord
                Me.LinkLabel2.Text = My.Resources.textCZ.recordmoveback
                Me.LinkLabel1.Text = My.Resources.textCZ.recordmoveoverview

                Me.TabPage2.Text = My.Resources.textCZ.setuptabpaths
                Me.Label14.Text = My.Resources.textCZ.setuppathssnapshots

                Me.menuitemclose.Text = My.Resources.textCZ.menuitemclose
        End Select

        ' Runs for every language. Each call appends another node, so this expects to run once on
        ' an empty tree.
        Me.TreeView1.Nodes.Add(mMain.GetText("treeviewloading"))
        ' Nodes(0) is the node added on the line above only when the tree was empty before this
        ' call. On a tree that already had nodes, this Tag lands on the older first node instead.
        Me.TreeView1.Nodes(0).Tag = -1
    End Sub

    ''' <summary>
    ''' TextBox3_KeyPress also calls this directly with Button1 as sender. sender and e are never
    ''' read, so both paths behave the same.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' Username and server are trimmed but the password is not. Spaces in a password are kept,
        ' and a password made only of spaces passes this check.
        If Me.TextBox1.Text.Trim = String.Empty Then
            Me.TextBox1.Focus()
            Exit Sub
        ElseIf Me.TextBox2.Text = String.Empty Then
            Me.TextBox2.Focus()
            Exit Sub
        ElseIf Me.TextBox3.Text.Trim = String.Empty Then
            Me.TextBox3.Focus()
            Exit Sub
        End If

        loginusername = TextBox1.Text.Trim
        loginpassword = TextBox2.Text
        loginserver = TextBox3.Text.Trim

        ' Button1 stays disabled while connecting. In this file it is enabled again only when the
        ' connect fails. That also blocks the Enter shortcut in TextBox3.
        Me.Button1.Enabled = False
        ' Label7 keeps this progress text until mainconnectedinvoked replaces it for results -1 or
        ' -2. On success, nothing in this file changes it again.
        Me.Label7.Text = mMain.GetText("loginpanelresult")
        Me.Label7.Visible = True

        ' This must run before SetConnectionParams and Connect, because both act on whatever
        ' mMain.maincommander holds. Only after this call does it hold the fresh commander with
        ' this form's handlers attached.
        openmaincommander()

        ' The parameters are set on the new commander before Connect, so they are in place when
        ' the connection opens. The key and IV values come from mMain and are not checked here.
        mMain.maincommander.SetConnectionParams(2, mMain.connectiondeskey, mMain.connectiondesiv, mMain.connectionaeskey, mMain.connectionaesiv)
        ' The method returns without waiting for the outcome. The outcome comes back through the
        ' ConnectStatus event that openmaincommander hooked to mainconnectedhandler, and then
        ' reaches mainconnectedinvoked on the form's thread.
        mMain.maincommander.Connect(loginserver, ADMINISTRATORPORT, "")
    End Sub

    Private Sub openmaincommander()
        ' The new commander replaces maincommander. mainopened tells closemaincommander that there
        ' are handlers to remove.
        mMain.maincommander = New cMobileCommander(1, "nortevio", "observer", 0)
        ' These three AddressOf targets must match the RemoveHandler calls in closemaincommander
        ' one for one. A handler added here but not removed there stays attached to the old
        ' commander object.
        AddHandler mMain.maincommander.ConnectStatus, AddressOf mainconnectedhandler
        AddHandler mMain.maincommander.Command, AddressOf maincommandhandler
        AddHandler mMain.maincommander.Disconnected, AddressOf maindisconnectedhandler
        mMain.mainopened = True
    End Sub

    Private Sub closemaincommander()
        ' Returns at once when no main commander is open, so calling this twice only closes once.
        If mMain.mainopened = False Then
            Exit Sub
        End If

        ' Handlers are detached before Close, so events that Close may raise are not posted to
        ' this form. mainopened is cleared only after Close returns.
        RemoveHandler mMain.maincommander.ConnectStatus, AddressOf mainconnectedhandler
        RemoveHandler mMain.maincommander.Command, AddressOf maincommandhandler
        RemoveHandler mMain.maincommander.Disconnected, AddressOf maindisconnectedhandler
        mMain.maincommander.Close()
        mMain.mainopened = False
    End Sub

    Private Sub openservercommander(ByVal servercontext As Short)
        ' commanders and servers share the servercontext index. servers(servercontext) must
        ' already exist, since its WatchDog event is hooked here. The watchdog is hooked but not
        ' enabled here.
        mMain.commanders(servercontext) = New cMobileCommander(1, "nortevio", "observer", servercontext)
        AddHandler mMain.commanders(servercontext).ConnectStatus, AddressOf serverconnectedhandler
        AddHandler mMain.commanders(servercontext).Disconnected, AddressOf serverdisconnectedhandler
        AddHandler mMain.commanders(servercontext).Command, AddressOf servercommandhandler
        AddHandler mMain.servers(servercontext).WatchDog, AddressOf watchdoghandler

        ' opened is set last. closeservercommander reads it to decide whether there are handlers
        ' to remove and a commander to close.
        mMain.servers(servercontext).opened = True
    End Sub

    Private Sub closeservercommander(ByVal servercontext As Short)
        ' The watchdog is stopped even for a server whose commander was never opened, because this
        ' comes before the opened check.
        mMain.servers(servercontext).serverwatchdog.Enabled = False
        ' When opened is False, the method returns here and leaves online and the stored commander
        ' untouched.
        If mMain.servers(servercontext).opened = False Then
            Exit Sub
        End If
        ' online is cleared before any handler is removed, so code reading it on this thread
        ' already sees the server as offline.
        mMain.servers(servercontext).online = False

        ' Handlers are removed before Close, so any event raised during Close no longer reaches
        ' this form. Resetting opened makes a second call return early.
        RemoveHandler mMain.servers(servercontext).WatchDog, AddressOf watchdoghandler
        RemoveHandler mMain.commanders(servercontext).ConnectStatus, AddressOf serverconnectedhandler
        RemoveHandler mMain.commanders(servercontext).Disconnected, AddressOf serverdisconnectedhandler
        RemoveHandler mMain.commanders(servercontext).Command, AddressOf servercommandhandler
        mMain.commanders(servercontext).Close()
        mMain.servers(servercontext).opened = False
    End Sub

    Private Sub mainconnectedhandler(ByVal sender As cMobileCommander, ByVal result As Integer, ByVal address As String, ByVal servercontext As Short)
        ' Posted with BeginInvoke so the work in mainconnectedinvoked runs on the form's thread.
        ' BeginInvoke returns at once and does not wait, so the handler may run after the
        ' commander has changed state.
        Me.BeginInvoke(mainconnectedeventhandler, result, servercontext)
    End Sub

    Private Sub maindisconnectedhandler(ByVal sender As cMobileCommander, ByVal clientcontext As Short, ByVal servercontext As Short)
        ' Both context values are forwarded unchanged, although maindisconnectedinvoked reads
        ' neither of them.
        Me.BeginInvoke(maindisconnectedeventhandler, clientcontext, servercontext)
    End Sub

    Private Sub maincommandhandler(ByVal sender As cMobileCommander, ByVal values() As String, ByVal clientcontext As Short, ByVal servercontext As Short)
        ' sender travels with the message so that maincommandinvoked can test ServerConnected on
        ' the commander that raised the event. This can differ from whatever mMain.maincommander
        ' holds by the time the message runs.
        Me.BeginInvoke(maincommandeventhandler, sender, values, clientcontext, servercontext)
    End Sub

    ''' <summary>
    ''' This runs on the form's thread through mainconnectedeventhandler. Result 0 is treated as
    ''' success and any other value as a failure. servercontext is not read.
    ''' </summary>
    Private Sub mainconnectedinvoked(ByVal result As Integer, ByVal servercontext As Short)
        ' Dim values(7) creates eight elements, indexes 0 to 7, and the success branch fills every
        ' one of them.
        Dim values(7) As String

        ' Results other than 0, -1 and -2 leave Label7 showing the text set in Button1_Click.
        If result <> 0 Then
            ' Example: with result -3, no Case matches, so Label7 keeps the progress text. The
            ' commander is still closed and Button1 re-enabled below.
            Select Case result
                Case -1
                    Me.Label7.Text = mMain.GetText("loginservernotfound")
                Case -2
                    Me.Label7.Text = mMain.GetText("loginservernotresponding")
            End Select
            ' The failed commander is closed, so the next sign-in opens a fresh one.
            closemaincommander()
            Me.TextBox3.Focus()
            Me.Button1.Enabled = True
        Else
            ' In this outgoing array the kind is at index 0 and the action at index 1. Arrays
            ' received in maincommandinvoked carry the kind at index 2 and the action at index 3,
            ' so code that builds arrays and code that reads them use different offsets.
            values(0) = "user"
            values(1) = "login"
            values(2) = loginusername
            values(3) = loginpassword
            values(4) = mMain.globalcompatibleversion
            values(5) = mMain.globalactualclientversion
            values(6) = "0"
            values(7) = "WMO"
            mMain.maincommander.SendCommand(values, 0, False, 0, False)

            ' Set as soon as the login is sent, before the server has answered it.
            mMain.globaladministratoronline = True
            ' RemoteAddress is read from the commander after SendCommand returns.
            loginip = mMain.maincommander.RemoteAddress
        End If
    End Sub

    Private Sub maindisconnectedinvoked(ByVal clientcontext As Short, ByVal servercontext As Short)
        ' globaladministratoronline is already False while the modal MsgBox is shown. Nothing here
        ' closes maincommander or re-enables Button1.
        mMain.globaladministratoronline = False
        MsgBox(mMain.GetText("admindisconnected"), MsgBoxStyle.Exclamation, "NORTEVIO")
    End Sub

    ''' <summary>
    ''' Every received array is read from index 2 on, so it must hold at least four elements before
    ''' any Select can run. A shorter array throws at values(2) or values(3).
    ''' </summary>
    Private Sub maincommandinvoked(ByVal sender As cMobileCommander, ByVal values() As String, ByVal clientcontext As Short, ByVal servercontext As Short)
        ' A message posted with BeginInvoke can run after its connection dropped. Checking
        ' ServerConnected here drops such late messages.
        If sender.ServerConnected = False Then
            Exit Sub
        End If

        ' Index 2 holds the message kind and index 3 the action. Indexes 0 and 1 are not read
        ' here. Kinds other than dataset and user, and unknown actions, are ignored.
        Select Case values(2)
            ' Only the get action with target madministrator is handled. It requires indexes 4 and
            ' 5, and any other dataset action or target falls through silently.
            Case "dataset"
                Select Case values(3)
                    Case "get"
                        Select Case values(4)
                            Case "madministrator"
                                Dim madministratorxml As String = values(5)
                                Dim sessionid As Long = 0
                                ' Trailing fields are optional. Each is read only when UBound
                                ' shows it was sent; otherwise the default above stays. Fields
                                ' read without such a check are required, and a shorter message
                                ' throws IndexOutOfRangeException on the form's thread.
                                If UBound(values) >= 6 Then sessionid = cMConvert.ToLong(values(6))
                                ' sessionid is 0 here when the sender stopped at index 5.
                                handledatasetgetmadministrator(madministratorxml, sessionid)
                        End Select
                End Select

            Case "user"
                Select Case values(3)

                    Case "login"
                        ' Indexes 4 to 10 are required. Example: a 12-field message (UBound 11)
                        ' sets clientcontext1 and leaves profile at 0 and rights empty.
                        Dim login As String = values(4)
                        Dim channelid As Integer = cMConvert.ToInteger(values(5))
                        Dim channeltype As Integer = cMConvert.ToInteger(values(6))
                        Dim name As String = values(7)
                        Dim password As String = values(8)
                        Dim address As String = values(9)
                        Dim builddate As String = values(10)
                        Dim clientcontext1 As Integer = 0
                        Dim profile As Integer = 0
                        Dim rights As String = String.Empty
                        Dim rightsgroup As String = String.Empty
                        Dim group As String = String.Empty
                        Dim counts As String = String.Empty
                        Dim numgroup As Integer = 0
                        Dim numdevice As Integer = 0
                        Dim datasetversion As Long = 0
                        Dim parameters As String = String.Empty
                        Dim nologin As Boolean = False

                        If UBound(values) >= 11 Then clientcontext1 = cMConvert.ToInteger(values(11))
                        If UBound(values) >= 12 Then profile = cMConvert.ToInteger(values(12))
                        If UBound(values) >= 13 Then rights = values(13)
                        If UBound(values) >= 14 Then rightsgroup = values(14)
                        If UBound(values) >= 15 Then group = values(15)
                        If UBound(values) >= 16 Then counts = values(16)
                        If UBound(values) >= 17 Then numgroup = cMConvert.ToInteger(values(17))
                        If UBound(values) >= 18 Then numdevice = cMConvert.ToInteger(values(18))
                        If UBound(values) >= 19 Then datasetversion = cMConvert.ToLong(values(19))
                        If UBound(values) >= 20 Then parameters = values(20)
                        ' Indexes 21 to 23 are not read. nologin needs at least 25 fields.
                        If UBound(values) >= 24 Then nologin = cMConvert.ToBool(values(24))

                        ' All eighteen values are passed in the order they were read. Fields the
                        ' sender omitted keep the defaults assigned above.
                        handleuserlogin(login, channelid, channeltype, name, password, address, builddate, clientcontext1, profile, rights, rightsgroup, group, counts, numgroup, numdevice, datasetversion, parameters, nologin)

                    Case "rights"
                        ' Indexes 4 to 7 are required. recordlimit stays 0 when the sender
                        ' stops at index 7.
                        Dim userid As Integer = cMConvert.ToInteger(values(4))
                        Dim userinternalid As Integer = cMConvert.ToInteger(values(5))
                        Dim permission As String = values(6)
                        Dim ptzpriority As Integer = cMConvert.ToInteger(values(7))
                        Dim recordlimit As Integer = 0

                        If UBound(values) >= 8 Then recordlimit = cMConvert.ToInteger(values(8))

                        handleuserrights(userid, userinternalid, permission, ptzpriority, recordlimit)

                    ' This uses the same layout as rights, with group ids in place of user ids.
                    ' Indexes 4 to 7 are required and recordlimit is optional at index 8.
                    Case "rightsgroup"
                        Dim groupid As Integer = cMConvert.ToInteger(values(4))
                        Dim groupinternalid As Integer = cMConvert.ToInteger(values(5))
                        Dim permission As String = values(6)
                        Dim ptzpriority As Integer = cMConvert.ToInteger(values(7))
                        Dim recordlimit As Integer = 0

                        If UBound(values) >= 8 Then recordlimit = cMConvert.ToInteger(values(8))

                        handleuserrightsgroup(groupid, groupinternalid, permission, ptzpriority, recordlimit)

                    ' Indexes 4 to 7 are all required and none is optional, so a message with
                    ' fewer than eight fields throws here.
                    Case "addgroup"
                        Dim id As Integer = cMConvert.ToInteger(values(4))
                        Dim internalid As Integer = cMConvert.ToInteger(values(5))
                        Dim name As String = values(6)
                        Dim group As String = values(7)

                        handleuseraddgroup(id, internalid, name, group)

                    ' Only index 4 is read, and any further fields are ignored.
                    Case "removegroup"
                        Dim groupid As Integer = cMConvert.ToInteger(values(4))

                        handleuserremovegroup(groupid)

                    ' Indexes 4 to 8 are all required, so the message needs at least nine fields.
                    ' The two dynamic group values are passed on as raw strings.
                    Case "updategroup"
                        Dim userid As Integer = cMConvert.ToInteger(values(4))
                        Dim userinternalid As Integer = cMConvert.ToInteger(values(5))
                        Dim staticgroupid As Integer = cMConvert.ToInteger(values(6))
                        Dim dynamicgroupids As String = values(7)
                        Dim dynamicgroupschedule As String = values(8)

                        handleuserupdategroup(userid, userinternalid, staticgroupid, dynamicgroupids, dynamicgroupschedule)

                    ' Indexes 4 to 6 are required, and the three ids are converted as Integer.
                    Case "dynamicgroup"
                        Dim groupid As Integer = cMConvert.ToInteger(values(4))
                        Dim userid As Integer = cMConvert.ToInteger(values(5))
                        Dim userinternalid As Integer = cMConvert.ToInteger(values(6))

                        handleuserdynamicgroup(groupid, userid, userinternalid)

                    ' Indexes 4 and 5 are required, and nothing past them is read.
                    Case "logoff"
                        Dim userid As Integer = cMConvert.ToInteger(values(4))
                        Dim userinternalid As Integer = cMConvert.ToInteger(values(5))

                        handleuserlogoff(userid, userinternalid)
                End Select
        End Select
    End Sub

    Private Sub serverconnectedhandler(ByVal sender As cMobileCommander, ByVal result As Integer, ByVal address As String, ByVal servercontext As Short)
        ' Only failures are posted to the form's thread. On success getserverdataset is called
        ' directly, without BeginInvoke, on the thread that raised ConnectStatus.
        If result < 0 Then
            Me.BeginInvoke(serverconnectedeventhandler, result, servercontext)
            Exit Sub
        End If

        ' Only negative results are posted above, so the success branch of serverconnectedinvoked,
        ' which sets online and hasdataactual, is not reached from this handler.
        getserverdataset(servercontext)
    End Sub

    Private Sub serverdisconnectedhandler(ByVal sender As cMobileCommander, ByVal clientcontext As Short, ByVal servercontext As Short)
        ' Every disconnect is posted, unlike ConnectStatus, so serverdisconnectedinvoked runs on
        ' the form's thread.
        Me.BeginInvoke(serverdisconnectedeventhandler, clientcontext, servercontext)
    End Sub

    Private Sub servercommandhandler(ByVal sender As cMobileCommander, ByVal values() As String, ByVal clientcontext As Short, ByVal servercontext As Short)
        ' As in maincommandhandler, sender is forwarded so the later ServerConnected test applies
        ' to the commander that raised the event.
        Me.BeginInvoke(servercommandeventhandler, sender, values, clientcontext, servercontext)
    End Sub

    Private Sub serverconnectedinvoked(ByVal result As Integer, ByVal servercontext As Short)
        ' The method returns quietly when servers has no object at this index, so nothing below
        ' dereferences Nothing.
        If mMain.servers(servercontext) Is Nothing = True Then Exit Sub

        ' A failed attempt turns the watchdog back on. Only closeservercommander turns it off.
        If result < 0 Then
            mMain.servers(servercontext).serverwatchdog.Enabled = True
        Else
            ' Setting hasdataactual opens the gate in servercommandinvoked. hasdataonce is not
            ' cleared on a later disconnect.
            mMain.servers(servercontext).online = True
            mMain.servers(servercontext).hasdataactual = True
            mMain.servers(servercontext).hasdataonce = True
            mMain.servers(servercontext).firstconnected = True

            ' refreshdevices runs after the flags are set, so anything it reads from this server
            ' already sees online and hasdataactual as True.
            refreshdevices()
        End If
    End Sub

    Private Sub serverdisconnectedinvoked(ByVal clientcontext As Short, ByVal servercontext As Short)
        If mMain.servers(servercontext) Is Nothing = True Then Exit Sub

        ' Clearing hasdataactual makes servercommandinvoked drop everything except dataset
        ' messages until the next successful connect.
        mMain.servers(servercontext).serverwatchdog.Enabled = True
        ' online is cleared together with hasdataactual. The stored commander is neither closed
        ' nor replaced here; only the watchdog is turned on.
        mMain.servers(servercontext).online = False
        mMain.servers(servercontext).hasdataactual = False
    End Sub

    Private Sub servercommandinvoked(ByVal sender As cMobileCommander, ByVal values() As String, ByVal clientcontext As Short, ByVal servercontext As Short)
        ' This is the same late-message check as in maincommandinvoked, made on the commander that
        ' raised the event.
        If sender.ServerConnected = False Then
            Exit Sub
        End If

        ' Must stay before the hasdataactual test, which dereferences servers(servercontext).
        If mMain.servers(servercontext) Is Nothing = True Then Exit Sub

        ' Until a connect has succeeded and hasdataactual is set, only dataset messages get
        ' through. All others are dropped, not queued. VB's And evaluates both sides, which works
        ' only because the Nothing check above has already returned for a missing server.
        If values(2) <> "dataset" And mMain.servers(servercontext).hasdataactual = False Then
            Exit Sub
        End If

        ' Handles the kinds dataset, device, ptzconfig, system and media. Other kinds and unknown
        ' actions are ignored.
        Select Case values(2)

            ' Every dataset message passes the hasdataactual gate, but only get with target
            ' mserver is acted on. For that target, index 5 is required and control is optional at
            ' index 6.
            Case "dataset"
                Select Case values(3)
                    Case "get"
                        Select Case values(4)
                            Case "mserver"
                                Dim serverxml As String = values(5)
                                Dim control As String = String.Empty
                                If UBound(values) >= 6 Then control = values(6)

                                handledatasetgetmserver(servercontext, serverxml, control)
                        End Select
                End Select

            ' For add, a message needs at least sixteen fields. deviceid is converted as Short,
            ' while the other numbers are converted as Integer.
            Case "device"
                Select Case values(3)
                    Case "add"
                        ' Indexes 4 to 15 are all required here.
                        Dim deviceid As Short = cMConvert.ToShort(values(4))
                        Dim devicename As String = values(5)
                        Dim devicetypeid As Integer = cMConvert.ToInteger(values(6))
                        Dim address As String = values(7)
                        Dim port As Integer = cMConvert.ToInteger(values(8))
                        Dim username As String = values(9)
                        Dim password As String = values(10)
                        Dim ptz As Integer = cMConvert.ToInteger(values(11))
                        Dim mediatypeid As Integer = cMConvert.ToInteger(values(12))
                        Dim primaryframerate As Integer = cMConvert.ToInteger(values(13))
                        Dim secondaryframerate As Integer = cMConvert.ToInteger(values(14))
                        Dim token As String = values(15)

                        handledeviceadd(servercontext, deviceid, devicename, devicetypeid, address, port, username, password, ptz, mediatypeid, primaryframerate, secondaryframerate, token)

                    ' deviceids is a single string passed to handledeviceremovebatch exactly as
                    ' received. No splitting happens here.
                    Case "removebatch"
                        Dim deviceids As String = values(4)

                        handledeviceremovebatch(servercontext, deviceids)

                    Case "update"
                        ' videostream requires indexes 5 to 18, so a shorter message throws before
                        ' the optional fields are checked.
                        Select Case values(4)
                            Case "videostream"
                                Dim mode As Integer = cMConvert.ToInteger(values(5))
                                Dim deviceids As String = values(6)
                                Dim mediatypeid As Integer = cMConvert.ToInteger(values(7))
                                Dim resolutionid As Integer = cMConvert.ToInteger(values(8))
                                Dim framerate As Integer = cMConvert.ToInteger(values(9))
                                Dim primaryframerate As Integer = cMConvert.ToInteger(values(10))
                                Dim secondaryframerate As Integer = cMConvert.ToInteger(values(11))
                                Dim compression As Integer = cMConvert.ToInteger(values(12))
                                Dim profile As String = values(13)
                                Dim bitrate As Integer = cMConvert.ToInteger(values(14))
                                Dim maxbitrate As Integer = cMConvert.ToInteger(values(15))
                                Dim bitratepriority As Integer = cMConvert.ToInteger(values(16))
                                Dim rotation As Integer = cMConvert.ToInteger(values(17))
                                Dim customstream As Integer = cMConvert.ToInteger(values(18))
                                Dim virtual As Integer = 0
                                Dim token As String = String.Empty

                                ' Optional from index 19. A 19-field message keeps
                                ' virtual at 0 and token empty.
                                If UBound(values) >= 19 Then virtual = cMConvert.ToInteger(values(19))
                                If UBound(values) >= 20 Then token = values(20)

                                handledeviceupdatevideostream(servercontext, mode, deviceids, mediatypeid, resolutionid, framerate, primaryframerate, secondaryframerate, compression, profile, bitrate, maxbitrate, bitratepriority, rotation, customstream, virtual, token)

                            Case "configuration"
                                ' configuration requires indexes 5 to 15, so it needs at least
                                ' sixteen fields. deviceids and geofontset are passed as raw
                                ' strings.
                                Dim mode As Integer = cMConvert.ToInteger(values(5))
                                Dim deviceids As String = values(6)
                                Dim devicename As String = values(7)
                                Dim ptz As Integer = cMConvert.ToInteger(values(8))
                                Dim recordingruleid As Integer = cMConvert.ToInteger(values(9))
                                Dim audiomode As Integer = cMConvert.ToInteger(values(10))
                                Dim persistent As Integer = cMConvert.ToInteger(values(11))
                                Dim geofontset As String = values(12)
                                Dim geosymbol As Integer = cMConvert.ToInteger(values(13))
                                Dim geocolor As Integer = cMConvert.ToInteger(values(14))
                                Dim usessl As Integer = cMConvert.ToInteger(values(15))
                                Dim audiodeviceid As Integer = 0
                                Dim recordoffset As Integer = 0

                                ' audiodeviceid needs at least 17 fields and recordoffset at least 19.
                                ' Index 17 is not read.
                                If UBound(values) >= 16 Then audiodeviceid = cMConvert.ToInteger(values(16))
                                If UBound(values) >= 18 Then recordoffset = cMConvert.ToInteger(values(18))

                                handledeviceupdateconfiguration(servercontext, mode, deviceids, devicename, ptz, recordingruleid, audiomode, persistent, geofontset, geosymbol, geocolor, usessl, audiodeviceid, recordoffset)

                        End Select
                End Select

            Case "ptzconfig"
                Select Case values(3)

                    ' Indexes 4 to 9 are required, so the message needs at least ten fields. The
                    ' device, preset and type ids are converted as Short.
                    Case "setpreset"
                        Dim deviceid As Short = cMConvert.ToShort(values(4))
                        Dim presetid As Short = cMConvert.ToShort(values(5))
                        Dim presettype As Short = cMConvert.ToShort(values(6))
                        Dim presetname As String = values(7)
                        Dim userid As Integer = cMConvert.ToInteger(values(8))
                        Dim userinternalid As Integer = cMConvert.ToInteger(values(9))

                        handleptzconfigsetpreset(servercontext, deviceid, presetid, presettype, presetname, userid, userinternalid)

                End Select

            Case "system"
                Select Case values(3)

                    ' Indexes 4 to 8 are required. devices, permissions and ptzpriorities stay
                    ' unparsed strings for handlesystemrestrict to split.
                    Case "restrict"
                        Dim userid As Integer = cMConvert.ToInteger(values(4))
                        Dim userinternalid As Integer = cMConvert.ToInteger(values(5))
                        Dim devices As String = values(6)
                        Dim permissions As String = values(7)
                        Dim ptzpriorities As String = values(8)
                        Dim recordlimits As String = ""
                        ' recordlimits stays empty when the sender stops at index 8.
                        If UBound(values) >= 9 Then recordlimits = values(9)

                        handlesystemrestrict(servercontext, userid, userinternalid, devices, permissions, ptzpriorities, recordlimits)

                End Select
            Case "media"
                Select Case values(3)

                    ' Indexes 4 to 7 are required. readdata is passed on as the raw string at
                    ' index 7.
                    Case "loadstatsm"
                        Dim deviceid As Short = cMConvert.ToShort(values(4))
                        Dim usercontext As Integer = cMConvert.ToInteger(values(5))
                        Dim sessionid As Long = cMConvert.ToLong(values(6))
                        Dim readdata As String = values(7)

                        handlemedialoadstatsm(servercontext, deviceid, usercontext, sessionid, readdata)

                    ' Indexes 4 to 8 are required. firststamp and laststamp are passed as read,
                    ' and their order is not checked here.
                    Case "loadeventsm"
                        Dim deviceid As Short = cMConvert.ToShort(values(4))
                        Dim firststamp As Long = cMConvert.ToLong(values(5))
                        Dim laststamp As Long = cMConvert.ToLong(values(6))
                        Dim sessionid As Long = cMConvert.ToLong(values(7))
                        Dim eventdata As String = values(8)

                        handlemedialoadeventsm(servercontext, deviceid, firststamp, laststamp, sessionid, eventdata)

                End Select
        End Select
    End Sub


    ''' <summary>
    ''' Only Enter is acted on, and e.Handled is not set. The test uses the untrimmed text, so a
    ''' field holding only spaces still moves focus on, but Button1_Click rejects it later.
    ''' </summary>
    Private Sub TextBox1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox1.KeyPress
        ' Enter moves to the next field only when the current one has text.
        If e.KeyChar = ControlChars.Cr Then
            If Me.TextBox1.Text <> String.Empty Then
                Me.TextBox2.Focus()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Like Button1_Click, this test on the password uses the untrimmed text, so both agree on what
    ''' counts as empty.
    ''' </summary>
    Private Sub TextBox2_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox2.KeyPress
        If e.KeyChar = ControlChars.Cr Then
            If Me.TextBox2.Text <> String.Empty Then
                Me.TextBox3.Focus()
            End If
        End If
    End Sub

    Private Sub TextBox3_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox3.KeyPress
        ' Unlike the other two boxes, Enter here submits the login instead of moving focus.
        If e.KeyChar = ControlChars.Cr Then
            If Me.TextBox3.Text <> String.Empty Then
                If Me.Button1.Enabled = True Then
                    ' Runs only when Button1 is enabled, so Enter cannot start a second login
                    ' while one is connecting. This check uses the untrimmed text; Button1_Click
                    ' repeats it with Trim.
                    Button1_Click(Button1, New System.EventArgs())
                End If
            End If
        End If
    End Sub

End Class
