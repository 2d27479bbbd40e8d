<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmWaveRider
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmWaveRider))
        Me.labAbout = New System.Windows.Forms.Label()
        Me.labInstructions = New System.Windows.Forms.Label()
        Me.labSlogan = New System.Windows.Forms.Label()
        Me.lab01Head = New System.Windows.Forms.Label()
        Me.lab02Head = New System.Windows.Forms.Label()
        Me.lab03Head = New System.Windows.Forms.Label()
        Me.lab01Foot = New System.Windows.Forms.Label()
        Me.lab02Foot = New System.Windows.Forms.Label()
        Me.lab03Foot = New System.Windows.Forms.Label()
        Me.lab01Main = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.lab01bubble = New System.Windows.Forms.Label()
        Me.lab02bubble = New System.Windows.Forms.Label()
        Me.lab03bubble = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'labAbout
        '
        Me.labAbout.BackColor = System.Drawing.Color.Transparent
        Me.labAbout.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labAbout.ForeColor = System.Drawing.Color.White
        Me.labAbout.Location = New System.Drawing.Point(6, 5)
        Me.labAbout.Name = "labAbout"
        Me.labAbout.Size = New System.Drawing.Size(407, 20)
        Me.labAbout.TabIndex = 0
        Me.labAbout.Text = "[name] Professional Upgrade Package"
        Me.labAbout.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'labInstructions
        '
        Me.labInstructions.BackColor = System.Drawing.Color.Transparent
        Me.labInstructions.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labInstructions.ForeColor = System.Drawing.Color.White
        Me.labInstructions.Location = New System.Drawing.Point(430, 35)
        Me.labInstructions.Name = "labInstructions"
        Me.labInstructions.Size = New System.Drawing.Size(255, 20)
        Me.labInstructions.TabIndex = 1
        Me.labInstructions.Text = "Click anywhere on this page to BUY today..."
        Me.labInstructions.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'labSlogan
        '
        Me.labSlogan.BackColor = System.Drawing.Color.Transparent
        Me.labSlogan.Font = New System.Drawing.Font("Arial", 9.0!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labSlogan.ForeColor = System.Drawing.Color.White
        Me.labSlogan.Location = New System.Drawing.Point(9, 512)
        Me.labSlogan.Name = "labSlogan"
        Me.labSlogan.Size = New System.Drawing.Size(685, 25)
        Me.labSlogan.TabIndex = 2
        Me.labSlogan.Text = """I really need [name] because it saves time, effort and precious money... It's th" & _
            "e best!"""
        Me.labSlogan.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lab01Head
        '
        Me.lab01Head.BackColor = System.Drawing.Color.Transparent
        Me.lab01Head.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lab01Head.ForeColor = System.Drawing.Color.Teal
        Me.lab01Head.Location = New System.Drawing.Point(28, 335)
        Me.lab01Head.Name = "lab01Head"
        Me.lab01Head.Size = New System.Drawing.Size(210, 20)
        Me.lab01Head.TabIndex = 3
        Me.lab01Head.Text = "100% safe, secure, easy!"
        Me.lab01Head.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lab02Head
        '
        Me.lab02Head.BackColor = System.Drawing.Color.Transparent
        Me.lab02Head.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lab02Head.ForeColor = System.Drawing.Color.Teal
        Me.lab02Head.Location = New System.Drawing.Point(248, 335)
        Me.lab02Head.Name = "lab02Head"
        Me.lab02Head.Size = New System.Drawing.Size(210, 20)
        Me.lab02Head.TabIndex = 4
        Me.lab02Head.Text = "Fast, instant access..."
        Me.lab02Head.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lab03Head
        '
        Me.lab03Head.BackColor = System.Drawing.Color.Transparent
        Me.lab03Head.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lab03Head.ForeColor = System.Drawing.Color.Teal
        Me.lab03Head.Location = New System.Drawing.Point(465, 335)
        Me.lab03Head.Name = "lab03Head"
        Me.lab03Head.Size = New System.Drawing.Size(210, 20)
        Me.lab03Head.TabIndex = 5
        Me.lab03Head.Text = "Quick registration - GO!"
        Me.lab03Head.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lab01Foot
        '
        Me.lab01Foot.BackColor = System.Drawing.Color.Transparent
        Me.lab01Foot.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lab01Foot.ForeColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lab01Foot.Location = New System.Drawing.Point(28, 440)
        Me.lab01Foot.Name = "lab01Foot"
        Me.lab01Foot.Size = New System.Drawing.Size(210, 35)
        Me.lab01Foot.TabIndex = 6
        Me.lab01Foot.Text = "ALL MAJOR CARDS ACCEPTED..." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "You DON'T need a PayPal account"
        Me.lab01Foot.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lab02Foot
        '
        Me.lab02Foot.BackColor = System.Drawing.Color.Transparent
        Me.lab02Foot.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lab02Foot.ForeColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lab02Foot.Location = New System.Drawing.Point(247, 440)
        Me.lab02Foot.Name = "lab02Foot"
        Me.lab02Foot.Size = New System.Drawing.Size(210, 35)
        Me.lab02Foot.TabIndex = 7
        Me.lab02Foot.Text = "ALWAYS purchase the latest, most" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "up-to-date DIGITAL unlock code!"
        Me.lab02Foot.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lab03Foot
        '
        Me.lab03Foot.BackColor = System.Drawing.Color.Transparent
        Me.lab03Foot.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lab03Foot.ForeColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lab03Foot.Location = New System.Drawing.Point(465, 440)
        Me.lab03Foot.Name = "lab03Foot"
        Me.lab03Foot.Size = New System.Drawing.Size(210, 35)
        Me.lab03Foot.TabIndex = 8
        Me.lab03Foot.Text = "SWIFTLY RUNNING SOFTWARE" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "That's how we deliver right now"
        Me.lab03Foot.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lab01Main
        '
        Me.lab01Main.BackColor = System.Drawing.Color.Transparent
        Me.lab01Main.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lab01Main.ForeColor = System.Drawing.Color.Black
        Me.lab01Main.Location = New System.Drawing.Point(31, 369)
        Me.lab01Main.Name = "lab01Main"
        Me.lab01Main.Size = New System.Drawing.Size(205, 70)
        Me.lab01Main.TabIndex = 9
        Me.lab01Main.Text = "Click HERE right now and our instant" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "upgrade page will open in your int" & _
            "ernet" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "browser. You'll see all the fast, easy" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "ways to " & _
            "pay for this amazing software."
        Me.lab01Main.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.Color.Black
        Me.Label1.Location = New System.Drawing.Point(249, 369)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(205, 70)
        Me.Label1.TabIndex = 10
        Me.Label1.Text = "Why wait? As soon as your payment" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "has cleared (a few seconds) we" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "take you straigh" & _
            "t to the official KEY" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "ACCESS DISPLAY page, no fuss."
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.Color.Transparent
        Me.Label2.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.Color.Black
        Me.Label2.Location = New System.Drawing.Point(467, 369)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(205, 70)
        Me.Label2.TabIndex = 11
        Me.Label2.Text = "It's just about the easiest way to get" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "started in professional sound" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "engineering. As soo" & _
            "n as you've" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "registered, simply click to go."
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lab01bubble
        '
        Me.lab01bubble.BackColor = System.Drawing.Color.Transparent
        Me.lab01bubble.Font = New System.Drawing.Font("Arial", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lab01bubble.ForeColor = System.Drawing.Color.White
        Me.lab01bubble.Location = New System.Drawing.Point(28, 132)
        Me.lab01bubble.Name = "lab01bubble"
        Me.lab01bubble.Size = New System.Drawing.Size(210, 30)
        Me.lab01bubble.TabIndex = 12
        Me.lab01bubble.Text = "BUY it now"
        Me.lab01bubble.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lab02bubble
        '
        Me.lab02bubble.BackColor = System.Drawing.Color.Transparent
        Me.lab02bubble.Font = New System.Drawing.Font("Arial", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lab02bubble.ForeColor = System.Drawing.Color.White
        Me.lab02bubble.Location = New System.Drawing.Point(247, 132)
        Me.lab02bubble.Name = "lab02bubble"
        Me.lab02bubble.Size = New System.Drawing.Size(210, 30)
        Me.lab02bubble.TabIndex = 13
        Me.lab02bubble.Text = "Register it FAST"
        Me.lab02bubble.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lab03bubble
        '
        Me.lab03bubble.BackColor = System.Drawing.Color.Transparent
        Me.lab03bubble.Font = New System.Drawing.Font("Arial", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lab03bubble.ForeColor = System.Drawing.Color.White
        Me.lab03bubble.Location = New System.Drawing.Point(465, 132)
        Me.lab03bubble.Name = "lab03bubble"
        Me.lab03bubble.Size = New System.Drawing.Size(210, 30)
        Me.lab03bubble.TabIndex = 14
        Me.lab03bubble.Text = "USE it today"
        Me.lab03bubble.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'frmWaveRider
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.Black
        Me.BackgroundImage = CType(resources.GetObject("$this.BackgroundImage"), System.Drawing.Image)
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.ClientSize = New System.Drawing.Size(704, 547)
        Me.Controls.Add(Me.lab03bubble)
        Me.Controls.Add(Me.lab02bubble)
        Me.Controls.Add(Me.lab01bubble)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.lab01Main)
        Me.Controls.Add(Me.lab03Foot)
        Me.Controls.Add(Me.lab02Foot)
        Me.Controls.Add(Me.lab01Foot)
        Me.Controls.Add(Me.lab03Head)
        Me.Controls.Add(Me.lab02Head)
        Me.Controls.Add(Me.lab01Head)
        Me.Controls.Add(Me.labSlogan)
        Me.Controls.Add(Me.labInstructions)
        Me.Controls.Add(Me.labAbout)
        Me.Cursor = System.Windows.Forms.Cursors.Hand
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmWaveRider"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents labAbout As System.Windows.Forms.Label
    Friend WithEvents labInstructions As System.Windows.Forms.Label
    Friend WithEvents labSlogan As System.Windows.Forms.Label
    Friend WithEvents lab01Head As System.Windows.Forms.Label
    Friend WithEvents lab02Head As System.Windows.Forms.Label
    Friend WithEvents lab03Head As System.Windows.Forms.Label
    Friend WithEvents lab01Foot As System.Windows.Forms.Label
    Friend WithEvents lab02Foot As System.Windows.Forms.Label
    Friend WithEvents lab03Foot As System.Windows.Forms.Label
    Friend WithEvents lab01Main As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents lab01bubble As System.Windows.Forms.Label
    Friend WithEvents lab02bubble As System.Windows.Forms.Label
    Friend WithEvents lab03bubble As System.Windows.Forms.Label
End Class
