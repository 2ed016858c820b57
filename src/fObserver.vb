' Hosts the main observer window, which sets up shared client services when it loads and tears
' them down when it closes. Load creates the event delegates, media time, network manager, default
' local settings, replay engine and audio player, then builds the client version string shown in a
' label. Closing shuts down replay, video and audio, closes every server connection and its
' watchdog, sends a logout over the main connection if a user is logged in, then detaches the
' network manager and media time. On the welcome panel, clicking a language picture loads texts in
' that language and moves on to the login panel.
Imports Microsoft.VisualBasic
Imports System
Imports System.Threading
Imports System.Data.SqlClient
Imports Microsoft.WindowsCE.Forms
Imports System.Windows.Forms


Partial Public Class fObserver
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    Friend WithEvents Button8 As System.Windows.Forms.Button
    Friend WithEvents UcImageButton3 As mobserver.ucImageButton
    Friend WithEvents UcImageButton4 As mobserver.ucImageButton
    Friend WithEvents UcLiveViewer22 As mobserver.ucLiveViewer2
    Friend WithEvents UcReplayController1 As mobserver.ucReplayController
    Friend WithEvents panelrecord As System.Windows.Forms.Panel
    Friend WithEvents Panel5 As System.Windows.Forms.Panel
    Friend WithEvents LinkLabel2 As System.Windows.Forms.LinkLabel
    Friend WithEvents ListBox1 As System.Windows.Forms.ListBox
    Friend WithEvents UcSimpleGrid1 As mobserver.ucSimpleGrid
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents PictureBox5 As System.Windows.Forms.PictureBox
    Friend WithEvents ComboBox2 As System.Windows.Forms.ComboBox
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents PictureBox6 As System.Windows.Forms.PictureBox
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents TextBox4 As System.Windows.Forms.TextBox
    Friend WithEvents Button12 As System.Windows.Forms.Button
    Friend WithEvents Button11 As System.Windows.Forms.Button
    Friend WithEvents Button10 As System.Windows.Forms.Button
    Friend WithEvents Button9 As System.Windows.Forms.Button
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents IcFixedPicture1 As mobserver.icFixedPicture
    Friend WithEvents IcFixedPicture2 As mobserver.icFixedPicture
    Friend WithEvents IcFixedPicture4 As mobserver.icFixedPicture
    Friend WithEvents IcFixedPicture3 As mobserver.icFixedPicture
    Friend WithEvents panellogin As System.Windows.Forms.Panel
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents PictureBox4 As System.Windows.Forms.PictureBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents TextBox3 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox2 As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents menuitemclose As System.Windows.Forms.MenuItem
#End Region

    ''' <summary>
    ''' Created in attachreplayengine with this form passed in, and closed as the first step of
    ''' closing.
    ''' </summary>
    Private WithEvents replayengine As cMClientReplayEngine
    ''' <summary>
    ''' Declared WithEvents so handlers in the form can subscribe to its events through Handles
    ''' clauses.
    ''' </summary>
    Private WithEvents audioreceiver As cAudioReceiver


    ''' <summary>
    ''' Media is shut down before any connection, and the logout goes out before the main commander
    ''' is closed. The network manager and media time are detached last, the reverse of load, where
    ''' they are attached first.
    ''' </summary>
    Private Sub fObserver_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        detachreplayengine()
        closelivevideo()
        closerecordedvideo()
        detachaudio()

        Dim i As Integer
        Dim id As Short
        ' Each entry in serverids is a 1-based server number, so one is subtracted to index
        ' servers; for example, an entry of 3 closes servers(2).
        For i = 0 To UBound(serverids)
            id = serverids(i) - 1
            closeservercommander(id)
            servers(id).serverwatchdog.Dispose()
        Next
        If Not maincommander Is Nothing Then


            ' A logout is sent only for a positive user id. The command carries four strings:
            ' "user", "logout", the user id and the internal id.
            If globaluserid > 0 Then
                Dim cmdm(3) As String
                cmdm(0) = "user"
                cmdm(1) = "logout"
                cmdm(2) = cMConvert.ToString(globaluserid)
                cmdm(3) = cMConvert.ToString(globaluserinternalid)
                maincommander.SendCommand(cmdm, 0, False, 0, False)
                ' Waits 10 ms between queuing the logout and closing the main commander below.
                Threading.Thread.Sleep(10)
            End If
            closemaincommander()
        End If
        detachnetmanager()

        detachmediatime()
    End Sub
    ''' <summary>
    ''' The delegates are built first so the connection handlers exist before any networking starts;
    ''' the remaining attach steps follow the reverse of the closing order.
    ''' </summary>
    Private Sub fObserver_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        attachdelegates()
        attachmediatime()
        attachnetmanager()
        attachlocalsettings()
        attachreplayengine()

        attachaudio()

        Dim clientversion As Version
        clientversion = Reflection.Assembly.GetExecutingAssembly.GetName.Version
        ' Only Major.Minor.Build are used, so the assembly's revision number is dropped from the
        ' displayed and global version string.
        globalactualclientversion = cMConvert.ToString(clientversion.Major) + "." + cMConvert.ToString(clientversion.Minor) + "." + cMConvert.ToString(clientversion.Build)
        globalcompatibleversion = "3.9.5"
        Label15.Text += " " + globalactualclientversion
        globalaesstring = String.Empty
        globalaeskey = New Byte() {}

    End Sub
    ''' <summary>
    ''' The player is opened here and closed in detachaudio; the receiver is only created here.
    ''' </summary>
    Private Sub attachaudio()
        audioplayer = New cWavePlayer
        audioplayer.Open()
        audioreceiver = New cAudioReceiver

    End Sub

    Private Sub detachaudio()
        audioplayer.Close()
    End Sub
    Private Sub attachreplayengine()
        replayengine = New cMClientReplayEngine(Me)

    End Sub
    Private Sub detachreplayengine()
        replayengine.Close()
    End Sub


    ''' <summary>
    ''' Resets the local display, PTZ, snapshot and recording defaults on each load, overwriting any
    ''' earlier values in these globals.
    ''' </summary>
    Private Sub attachlocalsettings()
        localptzsensitivity = 9
        locallivefps = -1
        localaspectratio = True
        localupsampling = True
        localforcedigitalzoom = False
        localsnapshotfolder = "My Documents\My Pictures\NORTEVIO Snapshots\"
        localrecordspanseconds = 10

    End Sub

    ''' <summary>
    ''' Main and server connections use the same three delegate types but point at different
    ''' targets, so each kind of connection has its events routed to its own set of methods.
    ''' </summary>
    Private Sub attachdelegates()
        mainconnectedeventhandler = New mMain.ConnectStatusEventHandler(AddressOf mainconnectedinvoked)
        maindisconnectedeventhandler = New mMain.DisconnectedEventHandler(AddressOf maindisconnectedinvoked)
        maincommandeventhandler = New mMain.CommandEventHandler(AddressOf maincommandinvoked)

        serverconnectedeventhandler = New mMain.ConnectStatusEventHandler(AddressOf serverconnectedinvoked)
        serverdisconnectedeventhandler = New mMain.DisconnectedEventHandler(AddressOf serverdisconnectedinvoked)
        servercommandeventhandler = New mMain.CommandEventHandler(AddressOf servercommandinvoked)
    End Sub
    Private Sub attachnetmanager()

        mNetManager.Open()

    End Sub
    Private Sub detachnetmanager()
        mNetManager.Close()

    End Sub

    Private Sub panelwelcome_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles panelwelcome.Resize

        ' Centers two 50-pixel pictures with a 20-pixel gap (120 pixels in total); a width of 240
        ' gives a left of 60. The Double result is rounded to Integer, so a width of 241 gives
        ' 60.5, which rounds to 60.
        Dim pictureleft As Integer = (panelwelcome.Width - 50 - 20 - 50) / 2

        PictureBox2.Location = New Point(pictureleft, PictureBox2.Top)
        PictureBox2.Size = New Size(50, 26)
        ' Uses PictureBox2.Top so both pictures sit on the same row.
        PictureBox3.Location = New Point(pictureleft + 50 + 20, PictureBox2.Top)
        PictureBox3.Size = New Size(50, 26)

    End Sub
    Private Sub languageclick(ByVal sender As Object, ByVal e As System.EventArgs) Handles PictureBox2.Click, PictureBox3.Click
        Dim pb As PictureBox = CType(sender, PictureBox)
        ' Each language picture's Tag must hold a value CInt can convert, because that value
        ' becomes the language index.
        Dim index As Integer = CInt(pb.Tag)
        selectlanguage(index)

    End Sub
    Private Sub selectlanguage(ByVal index As Integer)
        ' The language is set before loadtexts so that texts load in the chosen language. The menu
        ' is then enabled and the view switches from the welcome panel to the login panel, with
        ' focus on the first text box.
        globallanguage = index

        loadtexts()
        Me.Main1.Enabled = True
        panelwelcome.Visible = False
        panellogin.Visible = True
        TextBox1.Focus()

    End Sub


End Class
