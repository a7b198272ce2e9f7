<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class transpPrivewForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.txtCH = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.txtCW = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.txtCY = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtCX = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.btnGeneral = New System.Windows.Forms.Button()
        Me.lstFile = New System.Windows.Forms.ListBox()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.txtSize = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtStartPosition = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.cropCancelBtn1 = New System.Windows.Forms.Button()
        Me.cropSaveBtn = New System.Windows.Forms.Button()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.resizingTrackBar = New System.Windows.Forms.TrackBar()
        Me.PreviewPictureBox = New System.Windows.Forms.PictureBox()
        Me.crobPictureBox = New System.Windows.Forms.PictureBox()
        Me.Panel1.SuspendLayout()
        CType(Me.resizingTrackBar, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PreviewPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.crobPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.SystemColors.Control
        Me.Panel1.Controls.Add(Me.txtCH)
        Me.Panel1.Controls.Add(Me.Label6)
        Me.Panel1.Controls.Add(Me.txtCW)
        Me.Panel1.Controls.Add(Me.Label5)
        Me.Panel1.Controls.Add(Me.txtCY)
        Me.Panel1.Controls.Add(Me.Label2)
        Me.Panel1.Controls.Add(Me.txtCX)
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Controls.Add(Me.btnGeneral)
        Me.Panel1.Controls.Add(Me.lstFile)
        Me.Panel1.Controls.Add(Me.Button2)
        Me.Panel1.Controls.Add(Me.txtSize)
        Me.Panel1.Controls.Add(Me.Label4)
        Me.Panel1.Controls.Add(Me.txtStartPosition)
        Me.Panel1.Controls.Add(Me.Label3)
        Me.Panel1.Controls.Add(Me.cropCancelBtn1)
        Me.Panel1.Controls.Add(Me.cropSaveBtn)
        Me.Panel1.Controls.Add(Me.Button1)
        Me.Panel1.Controls.Add(Me.resizingTrackBar)
        Me.Panel1.Controls.Add(Me.PreviewPictureBox)
        Me.Panel1.Controls.Add(Me.crobPictureBox)
        Me.Panel1.Location = New System.Drawing.Point(-1, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(1050, 772)
        Me.Panel1.TabIndex = 2
        '
        'txtCH
        '
        Me.txtCH.Location = New System.Drawing.Point(476, 647)
        Me.txtCH.Name = "txtCH"
        Me.txtCH.Size = New System.Drawing.Size(100, 20)
        Me.txtCH.TabIndex = 35
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(451, 649)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(19, 13)
        Me.Label6.TabIndex = 34
        Me.Label6.Text = "ch"
        '
        'txtCW
        '
        Me.txtCW.Location = New System.Drawing.Point(332, 646)
        Me.txtCW.Name = "txtCW"
        Me.txtCW.Size = New System.Drawing.Size(100, 20)
        Me.txtCW.TabIndex = 33
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(305, 647)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(21, 13)
        Me.Label5.TabIndex = 32
        Me.Label5.Text = "cw"
        '
        'txtCY
        '
        Me.txtCY.Location = New System.Drawing.Point(181, 645)
        Me.txtCY.Name = "txtCY"
        Me.txtCY.Size = New System.Drawing.Size(100, 20)
        Me.txtCY.TabIndex = 31
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(157, 646)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(18, 13)
        Me.Label2.TabIndex = 30
        Me.Label2.Text = "cy"
        '
        'txtCX
        '
        Me.txtCX.Location = New System.Drawing.Point(39, 644)
        Me.txtCX.Name = "txtCX"
        Me.txtCX.Size = New System.Drawing.Size(100, 20)
        Me.txtCX.TabIndex = 29
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(15, 646)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(18, 13)
        Me.Label1.TabIndex = 28
        Me.Label1.Text = "cx"
        '
        'btnGeneral
        '
        Me.btnGeneral.Location = New System.Drawing.Point(727, 706)
        Me.btnGeneral.Name = "btnGeneral"
        Me.btnGeneral.Size = New System.Drawing.Size(75, 23)
        Me.btnGeneral.TabIndex = 27
        Me.btnGeneral.Text = "General"
        Me.btnGeneral.UseVisualStyleBackColor = True
        '
        'lstFile
        '
        Me.lstFile.FormattingEnabled = True
        Me.lstFile.Location = New System.Drawing.Point(833, 176)
        Me.lstFile.Name = "lstFile"
        Me.lstFile.Size = New System.Drawing.Size(185, 43)
        Me.lstFile.TabIndex = 26
        '
        'Button2
        '
        Me.Button2.Location = New System.Drawing.Point(412, 706)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(75, 23)
        Me.Button2.TabIndex = 25
        Me.Button2.Text = "Create"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'txtSize
        '
        Me.txtSize.Location = New System.Drawing.Point(270, 708)
        Me.txtSize.Name = "txtSize"
        Me.txtSize.Size = New System.Drawing.Size(124, 20)
        Me.txtSize.TabIndex = 24
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(237, 711)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(27, 13)
        Me.Label4.TabIndex = 23
        Me.Label4.Text = "Size"
        '
        'txtStartPosition
        '
        Me.txtStartPosition.Location = New System.Drawing.Point(86, 708)
        Me.txtStartPosition.Name = "txtStartPosition"
        Me.txtStartPosition.Size = New System.Drawing.Size(124, 20)
        Me.txtStartPosition.TabIndex = 22
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(11, 711)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(69, 13)
        Me.Label3.TabIndex = 21
        Me.Label3.Text = "Start Position"
        '
        'cropCancelBtn1
        '
        Me.cropCancelBtn1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cropCancelBtn1.Location = New System.Drawing.Point(645, 706)
        Me.cropCancelBtn1.Name = "cropCancelBtn1"
        Me.cropCancelBtn1.Size = New System.Drawing.Size(75, 23)
        Me.cropCancelBtn1.TabIndex = 19
        Me.cropCancelBtn1.Text = "C"
        Me.cropCancelBtn1.UseVisualStyleBackColor = True
        '
        'cropSaveBtn
        '
        Me.cropSaveBtn.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cropSaveBtn.Location = New System.Drawing.Point(564, 706)
        Me.cropSaveBtn.Name = "cropSaveBtn"
        Me.cropSaveBtn.Size = New System.Drawing.Size(75, 23)
        Me.cropSaveBtn.TabIndex = 18
        Me.cropSaveBtn.Text = "S"
        Me.cropSaveBtn.UseVisualStyleBackColor = True
        '
        'Button1
        '
        Me.Button1.BackColor = System.Drawing.Color.Transparent
        Me.Button1.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button1.FlatAppearance.BorderSize = 0
        Me.Button1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button1.Location = New System.Drawing.Point(493, 706)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(65, 23)
        Me.Button1.TabIndex = 17
        Me.Button1.Text = "O"
        Me.Button1.UseVisualStyleBackColor = False
        '
        'resizingTrackBar
        '
        Me.resizingTrackBar.AutoSize = False
        Me.resizingTrackBar.LargeChange = 1
        Me.resizingTrackBar.Location = New System.Drawing.Point(865, 636)
        Me.resizingTrackBar.Name = "resizingTrackBar"
        Me.resizingTrackBar.Size = New System.Drawing.Size(79, 25)
        Me.resizingTrackBar.SmallChange = 0
        Me.resizingTrackBar.TabIndex = 15
        Me.resizingTrackBar.TickStyle = System.Windows.Forms.TickStyle.None
        '
        'PreviewPictureBox
        '
        Me.PreviewPictureBox.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.PreviewPictureBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PreviewPictureBox.Location = New System.Drawing.Point(865, 580)
        Me.PreviewPictureBox.Name = "PreviewPictureBox"
        Me.PreviewPictureBox.Size = New System.Drawing.Size(185, 50)
        Me.PreviewPictureBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.PreviewPictureBox.TabIndex = 6
        Me.PreviewPictureBox.TabStop = False
        '
        'crobPictureBox
        '
        Me.crobPictureBox.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.crobPictureBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.crobPictureBox.Cursor = System.Windows.Forms.Cursors.Cross
        Me.crobPictureBox.Location = New System.Drawing.Point(13, 12)
        Me.crobPictureBox.Name = "crobPictureBox"
        Me.crobPictureBox.Size = New System.Drawing.Size(795, 618)
        Me.crobPictureBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.crobPictureBox.TabIndex = 0
        Me.crobPictureBox.TabStop = False
        '
        'transpPrivewForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(202, Byte), Integer), CType(CType(202, Byte), Integer), CType(CType(202, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(815, 684)
        Me.Controls.Add(Me.Panel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.Name = "transpPrivewForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Infinite Config (img.jpg)"
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        CType(Me.resizingTrackBar, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PreviewPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.crobPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents resizingTrackBar As System.Windows.Forms.TrackBar
    Friend WithEvents PreviewPictureBox As System.Windows.Forms.PictureBox
    Friend WithEvents crobPictureBox As System.Windows.Forms.PictureBox
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents cropCancelBtn1 As System.Windows.Forms.Button
    Friend WithEvents cropSaveBtn As System.Windows.Forms.Button
    Friend WithEvents txtSize As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtStartPosition As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents lstFile As System.Windows.Forms.ListBox
    Friend WithEvents btnGeneral As System.Windows.Forms.Button
    Friend WithEvents txtCH As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtCW As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txtCY As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtCX As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
End Class
