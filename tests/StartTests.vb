''' <summary>
''' Checks how the application starts: mMain.Main refusing a platform other than Windows Mobile, the
''' panel the window opens on, and choosing a language by key or by picture. The first test runs
''' without cHost, so it answers message boxes with a timer of its own. The other tests open the
''' window through cHost.
''' </summary>
Public Class StartTests

    <Fact>
    Public Sub MainRefusesAnyPlatformButWindowsMobile()
        ' Messages is shared with cHost, and no cHost constructor runs here to clear it.
        cHost.Messages.Clear()
        ' Main runs on the test thread, so its box can only be answered by a timer that ticks
        ' inside the box's own message loop.
        Dim answerer As New Timer With {.Interval = 50, .Enabled = True}
        AddHandler answerer.Tick, Sub()
                                      For Each open As Form In Application.OpenForms
                                          If open.GetType.Name = "MessageBoxForm" Then
                                              cHost.Messages.Add(CStr(cHost.[Get](open, "msgbox_text")))
                                              open.DialogResult = DialogResult.OK
                                          End If
                                      Next
                                  End Sub
        mMain.Main()
        answerer.Dispose()
        Assert.Equal({"This application must be run on a Windows Mobile platform."}, cHost.Messages.ToArray)
        ' No fObserver is left open, so Main stopped before showing the window.
        Assert.DoesNotContain(Application.OpenForms.Cast(Of Form), Function(f) TypeOf f Is fObserver)
    End Sub

    <Fact>
    Public Sub WindowOpensOnTheWelcomePanel()
        Using host As New cHost
            Assert.True(host.Control("panelwelcome").Visible)
            Assert.False(host.Control("panellogin").Visible)
            ' The main menu stays disabled until a language is chosen.
            Assert.False(CType(host.Member("Main1"), MenuItem).Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub KeyTwoLoadsCzechAndShowsTheLogin()
        Using host As New cHost
            ' The key handler is invoked directly with D2 rather than through a real key press.
            host.Call("fObserver_KeyDown", host.Form, New KeyEventArgs(Keys.D2))
            Assert.Equal("Uživatel:", host.Control("Label3").Text)
            Assert.Equal("Zavřít", CType(host.Member("menuitemclose"), MenuItem).Text)
            Assert.True(host.Control("panellogin").Visible)
            Assert.False(host.Control("panelwelcome").Visible)
            Assert.True(CType(host.Member("Main1"), MenuItem).Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub ClickingTheEnglishPictureLoadsEnglish()
        Using host As New cHost
            host.Call("languageclick", host.Control("PictureBox2"), EventArgs.Empty)
            Assert.Equal("User:", host.Control("Label3").Text)
            ' Before any server is connected, the tree's only top node shows the loading text in
            ' the chosen language.
            Assert.Equal("Loading...", host.Tree().Nodes(0).Text)
            Assert.True(host.Control("panellogin").Visible)
        End Using
    End Sub

End Class
