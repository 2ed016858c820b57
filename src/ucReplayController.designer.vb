<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class ucReplayController
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ucReplayController))
        Me.playforwardimages1 = New System.Windows.Forms.ImageList
        Me.playforwardimages2 = New System.Windows.Forms.ImageList
        Me.playbackwardsimages1 = New System.Windows.Forms.ImageList
        Me.playbackwardsimages2 = New System.Windows.Forms.ImageList
        Me.pauseimages1 = New System.Windows.Forms.ImageList
        Me.pauseimages2 = New System.Windows.Forms.ImageList
        Me.skipforwardimages1 = New System.Windows.Forms.ImageList
        Me.skipforwardimages2 = New System.Windows.Forms.ImageList
        Me.skipbackwardsimages1 = New System.Windows.Forms.ImageList
        Me.skipbackwardsimages2 = New System.Windows.Forms.ImageList
        Me.UcImageButton1 = New mobserver.ucImageButton
        Me.UcImageButton2 = New mobserver.ucImageButton
        Me.UcImageButton3 = New mobserver.ucImageButton
        Me.UcImageButton4 = New mobserver.ucImageButton
        Me.UcImageButton5 = New mobserver.ucImageButton
        Me.SuspendLayout()
        '
        'playforwardimages1
        '
        Me.playforwardimages1.ImageSize = New System.Drawing.Size(26, 26)
        Me.playforwardimages1.Images.Clear()
        Me.playforwardimages1.Images.Add(CType(resources.GetObject("resource"), System.Drawing.Image))
        Me.playforwardimages1.Images.Add(CType(resources.GetObject("resource1"), System.Drawing.Image))
        '
        'playforwardimages2
        '
        Me.playforwardimages2.ImageSize = New System.Drawing.Size(52, 52)
        Me.playforwardimages2.Images.Clear()
        Me.playforwardimages2.Images.Add(CType(resources.GetObject("resource2"), System.Drawing.Image))
        Me.playforwardimages2.Images.Add(CType(resources.GetObject("resource3"), System.Drawing.Image))
        '
        'playbackwardsimages1
        '
        Me.playbackwardsimages1.ImageSize = New System.Drawing.Size(26, 26)
        Me.playbackwardsimages1.Images.Clear()
        Me.playbackwardsimages1.Images.Add(CType(resources.GetObject("resource4"), System.Drawing.Image))
        Me.playbackwardsimages1.Images.Add(CType(resources.GetObject("resource5"), System.Drawing.Image))
        '
        'playbackwardsimages2
        '
        Me.playbackwardsimages2.ImageSize = New System.Drawing.Size(52, 52)
        Me.playbackwardsimages2.Images.Clear()
        Me.playbackwardsimages2.Images.Add(CType(resources.GetObject("resource6"), System.Drawing.Image))
        Me.playbackwardsimages2.Images.Add(CType(resources.GetObject("resource7"), System.Drawing.Image))
        '
        'pauseimages1
        '
        Me.pauseimages1.ImageSize = New System.Drawing.Size(26, 26)
        Me.pauseimages1.Images.Clear()
        Me.pauseimages1.Images.Add(CType(resources.GetObject("resource8"), System.Drawing.Image))
        Me.pauseimages1.Images.Add(CType(resources.GetObject("resource9"), System.Drawing.Image))
        '
        'pauseimages2
        '
        Me.pauseimages2.ImageSize = New System.Drawing.Size(52, 52)
        Me.pauseimages2.Images.Clear()
        Me.pauseimages2.Images.Add(CType(resources.GetObject("resource10"), System.Drawing.Image))
        Me.pauseimages2.Images.Add(CType(resources.GetObject("resource11"), System.Drawing.Image))
        '
        'skipforwardimages1
        '
        Me.skipforwardimages1.ImageSize = New System.Drawing.Size(19, 19)
        Me.skipforwardimages1.Images.Clear()
        Me.skipforwardimages1.Images.Add(CType(resources.GetObject("resource12"), System.Drawing.Image))
        Me.skipforwardimages1.Images.Add(CType(resources.GetObject("resource13"), System.Drawing.Image))
        '
        'skipforwardimages2
        '
        Me.skipforwardimages2.ImageSize = New System.Drawing.Size(38, 38)
        Me.skipforwardimages2.Images.Clear()
        Me.skipforwardimages2.Images.Add(CType(resources.GetObject("resource14"), System.Drawing.Image))
        Me.skipforwardimages2.Images.Add(CType(resources.GetObject("resource15"), System.Drawing.Image))
        '
        'skipbackwardsimages1
        '
        Me.skipbackwardsimages1.ImageSize = New System.Drawing.Size(19, 19)
        Me.skipbackwardsimages1.Images.Clear()
        Me.skipbackwardsimages1.Images.Add(CType(resources.GetObject("resource16"), System.Drawing.Image))
        Me.skipbackwardsimages1.Images.Add(CType(resources.GetObject("resource17"), System.Drawing.Image))
        '
        'skipbackwardsimages2
        '
        Me.skipbackwardsimages2.ImageSize = New System.Drawing.Size(38, 38)
        Me.skipbackwardsimages2.Images.Clear()
        Me.skipbackwardsimages2.Images.Add(CType(resources.GetObject("resource18"), System.Drawing.Image))
        Me.skipbackwardsimages2.Images.Add(CType(resources.GetObject("resource19"), System.Drawing.Image))
        '
        'UcImageButton1
        '
        Me.UcImageButton1.BackColor = System.Drawing.Color.DimGray
        Me.UcImageButton1.Images1 = Me.playbackwardsimages1
        Me.UcImageButton1.Images2 = Me.playbackwardsimages2
        Me.UcImageButton1.Location = New System.Drawing.Point(24, 1)
        Me.UcImageButton1.Name = "UcImageButton1"
        Me.UcImageButton1.Size = New System.Drawing.Size(26, 26)
        Me.UcImageButton1.TabIndex = 1
        Me.UcImageButton1.TabStop = False
        '
        'UcImageButton2
        '
        Me.UcImageButton2.BackColor = System.Drawing.Color.DimGray
        Me.UcImageButton2.Images1 = Me.pauseimages1
        Me.UcImageButton2.Images2 = Me.pauseimages2
        Me.UcImageButton2.Location = New System.Drawing.Point(54, 1)
        Me.UcImageButton2.Name = "UcImageButton2"
        Me.UcImageButton2.Size = New System.Drawing.Size(26, 26)
        Me.UcImageButton2.TabIndex = 2
        Me.UcImageButton2.TabStop = False
        '
        'UcImageButton3
        '
        Me.UcImageButton3.BackColor = System.Drawing.Color.DimGray
        Me.UcImageButton3.Images1 = Me.playforwardimages1
        Me.UcImageButton3.Images2 = Me.playforwardimages2
        Me.UcImageButton3.Location = New System.Drawing.Point(84, 1)
        Me.UcImageButton3.Name = "UcImageButton3"
        Me.UcImageButton3.Size = New System.Drawing.Size(26, 26)
        Me.UcImageButton3.TabIndex = 3
        Me.UcImageButton3.TabStop = False
        '
        'UcImageButton4
        '
        Me.UcImageButton4.BackColor = System.Drawing.Color.DimGray
        Me.UcImageButton4.Images1 = Me.skipbackwardsimages1
        Me.UcImageButton4.Images2 = Me.skipbackwardsimages2
        Me.UcImageButton4.Location = New System.Drawing.Point(1, 4)
        Me.UcImageButton4.Name = "UcImageButton4"
        Me.UcImageButton4.Size = New System.Drawing.Size(19, 19)
        Me.UcImageButton4.TabIndex = 0
        Me.UcImageButton4.TabStop = False
        '
        'UcImageButton5
        '
        Me.UcImageButton5.BackColor = System.Drawing.Color.DimGray
        Me.UcImageButton5.Images1 = Me.skipforwardimages1
        Me.UcImageButton5.Images2 = Me.skipforwardimages2
        Me.UcImageButton5.Location = New System.Drawing.Point(114, 4)
        Me.UcImageButton5.Name = "UcImageButton5"
        Me.UcImageButton5.Size = New System.Drawing.Size(19, 19)
        Me.UcImageButton5.TabIndex = 4
        Me.UcImageButton5.TabStop = False
        '
        'ucReplayController
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.Color.DimGray
        Me.Controls.Add(Me.UcImageButton5)
        Me.Controls.Add(Me.UcImageButton4)
        Me.Controls.Add(Me.UcImageButton3)
        Me.Controls.Add(Me.UcImageButton2)
        Me.Controls.Add(Me.UcImageButton1)
        Me.Name = "ucReplayController"
        Me.Size = New System.Drawing.Size(134, 28)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents playforwardimages1 As System.Windows.Forms.ImageList
    Friend WithEvents playforwardimages2 As System.Windows.Forms.ImageList
    Friend WithEvents playbackwardsimages1 As System.Windows.Forms.ImageList
    Friend WithEvents playbackwardsimages2 As System.Windows.Forms.ImageList
    Friend WithEvents pauseimages1 As System.Windows.Forms.ImageList
    Friend WithEvents pauseimages2 As System.Windows.Forms.ImageList
    Friend WithEvents skipforwardimages1 As System.Windows.Forms.ImageList
    Friend WithEvents skipforwardimages2 As System.Windows.Forms.ImageList
    Friend WithEvents skipbackwardsimages1 As System.Windows.Forms.ImageList
    Friend WithEvents skipbackwardsimages2 As System.Windows.Forms.ImageList
    Friend WithEvents UcImageButton1 As mobserver.ucImageButton
    Friend WithEvents UcImageButton2 As mobserver.ucImageButton
    Friend WithEvents UcImageButton3 As mobserver.ucImageButton
    Friend WithEvents UcImageButton4 As mobserver.ucImageButton
    Friend WithEvents UcImageButton5 As mobserver.ucImageButton

End Class
