Namespace Fish
Partial Class frmFish
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents btnBake As System.Windows.Forms.Button
    Friend WithEvents picFishN As System.Windows.Forms.PictureBox
    Friend WithEvents picFishB As System.Windows.Forms.PictureBox
    Friend WithEvents lblBaked As System.Windows.Forms.Label
    Friend WithEvents btnCatch As System.Windows.Forms.Button
    Friend WithEvents picBurnt As System.Windows.Forms.PictureBox
    Friend WithEvents lblBurnt As System.Windows.Forms.Label
    Friend WithEvents lblCheck As System.Windows.Forms.Label
    Friend WithEvents btnTotals As System.Windows.Forms.Button
    Friend WithEvents grpTotals As System.Windows.Forms.GroupBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtFish As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtBurnt As System.Windows.Forms.TextBox
    Friend WithEvents txtSkill As System.Windows.Forms.TextBox
    Friend WithEvents txtBaked As System.Windows.Forms.TextBox

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmFish))
        Me.btnBake = New System.Windows.Forms.Button()
        Me.picFishN = New System.Windows.Forms.PictureBox()
        Me.picFishB = New System.Windows.Forms.PictureBox()
        Me.lblBaked = New System.Windows.Forms.Label()
        Me.btnCatch = New System.Windows.Forms.Button()
        Me.picBurnt = New System.Windows.Forms.PictureBox()
        Me.lblBurnt = New System.Windows.Forms.Label()
        Me.lblCheck = New System.Windows.Forms.Label()
        Me.btnTotals = New System.Windows.Forms.Button()
        Me.grpTotals = New System.Windows.Forms.GroupBox()
        Me.txtBaked = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtSkill = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtBurnt = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtFish = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.grpTotals.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnBake
        '
        Me.btnBake.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnBake.Location = New System.Drawing.Point(8, 8)
        Me.btnBake.Name = "btnBake"
        Me.btnBake.Size = New System.Drawing.Size(480, 24)
        Me.btnBake.TabIndex = 0
        Me.btnBake.Text = "Bake Fish"
        '
        'picFishN
        '
        Me.picFishN.Image = CType(resources.GetObject("picFishN.Image"), System.Drawing.Image)
        Me.picFishN.Location = New System.Drawing.Point(8, 40)
        Me.picFishN.Name = "picFishN"
        Me.picFishN.Size = New System.Drawing.Size(480, 264)
        Me.picFishN.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.picFishN.TabIndex = 1
        Me.picFishN.TabStop = False
        '
        'picFishB
        '
        Me.picFishB.Image = CType(resources.GetObject("picFishB.Image"), System.Drawing.Image)
        Me.picFishB.Location = New System.Drawing.Point(8, 40)
        Me.picFishB.Name = "picFishB"
        Me.picFishB.Size = New System.Drawing.Size(480, 264)
        Me.picFishB.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.picFishB.TabIndex = 2
        Me.picFishB.TabStop = False
        Me.picFishB.Visible = False
        '
        'lblBaked
        '
        Me.lblBaked.Font = New System.Drawing.Font("Microsoft Sans Serif", 36.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblBaked.Location = New System.Drawing.Point(0, 48)
        Me.lblBaked.Name = "lblBaked"
        Me.lblBaked.Size = New System.Drawing.Size(496, 56)
        Me.lblBaked.TabIndex = 3
        Me.lblBaked.Text = "BAKED!"
        Me.lblBaked.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblBaked.Visible = False
        '
        'btnCatch
        '
        Me.btnCatch.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnCatch.Location = New System.Drawing.Point(8, 8)
        Me.btnCatch.Name = "btnCatch"
        Me.btnCatch.Size = New System.Drawing.Size(480, 24)
        Me.btnCatch.TabIndex = 4
        Me.btnCatch.Text = "Catch a new fish"
        Me.btnCatch.Visible = False
        '
        'picBurnt
        '
        Me.picBurnt.Image = CType(resources.GetObject("picBurnt.Image"), System.Drawing.Image)
        Me.picBurnt.Location = New System.Drawing.Point(8, 40)
        Me.picBurnt.Name = "picBurnt"
        Me.picBurnt.Size = New System.Drawing.Size(480, 264)
        Me.picBurnt.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.picBurnt.TabIndex = 5
        Me.picBurnt.TabStop = False
        Me.picBurnt.Visible = False
        '
        'lblBurnt
        '
        Me.lblBurnt.Font = New System.Drawing.Font("Microsoft Sans Serif", 27.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblBurnt.ForeColor = System.Drawing.Color.Firebrick
        Me.lblBurnt.Location = New System.Drawing.Point(0, 48)
        Me.lblBurnt.Name = "lblBurnt"
        Me.lblBurnt.Size = New System.Drawing.Size(496, 42)
        Me.lblBurnt.TabIndex = 7
        Me.lblBurnt.Text = "YOU DICK YOU BURNT IT!"
        Me.lblBurnt.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblBurnt.Visible = False
        '
        'lblCheck
        '
        Me.lblCheck.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblCheck.Location = New System.Drawing.Point(77, 8)
        Me.lblCheck.Name = "lblCheck"
        Me.lblCheck.Size = New System.Drawing.Size(16, 16)
        Me.lblCheck.TabIndex = 8
        '
        'btnTotals
        '
        Me.btnTotals.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnTotals.Location = New System.Drawing.Point(8, 304)
        Me.btnTotals.Name = "btnTotals"
        Me.btnTotals.Size = New System.Drawing.Size(72, 19)
        Me.btnTotals.TabIndex = 9
        Me.btnTotals.Text = "See Totals"
        '
        'grpTotals
        '
        Me.grpTotals.Controls.Add(Me.lblCheck)
        Me.grpTotals.Controls.Add(Me.txtBaked)
        Me.grpTotals.Controls.Add(Me.Label4)
        Me.grpTotals.Controls.Add(Me.txtSkill)
        Me.grpTotals.Controls.Add(Me.Label3)
        Me.grpTotals.Controls.Add(Me.txtBurnt)
        Me.grpTotals.Controls.Add(Me.Label2)
        Me.grpTotals.Controls.Add(Me.txtFish)
        Me.grpTotals.Controls.Add(Me.Label1)
        Me.grpTotals.Location = New System.Drawing.Point(504, 8)
        Me.grpTotals.Name = "grpTotals"
        Me.grpTotals.Size = New System.Drawing.Size(96, 240)
        Me.grpTotals.TabIndex = 10
        Me.grpTotals.TabStop = False
        Me.grpTotals.Text = "Totals"
        Me.grpTotals.Visible = False
        '
        'txtBaked
        '
        Me.txtBaked.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtBaked.Location = New System.Drawing.Point(8, 96)
        Me.txtBaked.Name = "txtBaked"
        Me.txtBaked.Size = New System.Drawing.Size(80, 20)
        Me.txtBaked.TabIndex = 7
        Me.txtBaked.Text = ""
        '
        'Label4
        '
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(8, 72)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(80, 23)
        Me.Label4.TabIndex = 6
        Me.Label4.Text = "Baked :"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtSkill
        '
        Me.txtSkill.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtSkill.Location = New System.Drawing.Point(8, 208)
        Me.txtSkill.Name = "txtSkill"
        Me.txtSkill.Size = New System.Drawing.Size(80, 20)
        Me.txtSkill.TabIndex = 5
        Me.txtSkill.Text = ""
        '
        'Label3
        '
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(8, 184)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(80, 23)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "Skill :"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtBurnt
        '
        Me.txtBurnt.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtBurnt.Location = New System.Drawing.Point(8, 150)
        Me.txtBurnt.Name = "txtBurnt"
        Me.txtBurnt.Size = New System.Drawing.Size(80, 20)
        Me.txtBurnt.TabIndex = 3
        Me.txtBurnt.Text = ""
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(8, 126)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(80, 23)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Burnt :"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtFish
        '
        Me.txtFish.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtFish.Location = New System.Drawing.Point(8, 40)
        Me.txtFish.Name = "txtFish"
        Me.txtFish.Size = New System.Drawing.Size(80, 20)
        Me.txtFish.TabIndex = 1
        Me.txtFish.Text = ""
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(8, 16)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(80, 23)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "# of Fish :"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'frmFish
        '
        Me.AcceptButton = Me.btnBake
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(512, 326)
        Me.Controls.Add(Me.grpTotals)
        Me.Controls.Add(Me.btnTotals)
        Me.Controls.Add(Me.btnBake)
        Me.Controls.Add(Me.btnCatch)
        Me.Controls.Add(Me.picFishN)
        Me.Controls.Add(Me.lblBurnt)
        Me.Controls.Add(Me.lblBaked)
        Me.Controls.Add(Me.picFishB)
        Me.Controls.Add(Me.picBurnt)
        Me.Name = "frmFish"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Fish Baking"
        Me.grpTotals.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
