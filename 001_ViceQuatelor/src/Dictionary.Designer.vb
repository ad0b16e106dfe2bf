<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Dictionary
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Dictionary))
        Me.DictList = New System.Windows.Forms.ListBox
        Me.CheckBox1 = New System.Windows.Forms.CheckBox
        Me.ChangeListItem = New System.Windows.Forms.TextBox
        Me.CheckBox2 = New System.Windows.Forms.CheckBox
        Me.SearchPanel = New System.Windows.Forms.Panel
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.SearchBox = New System.Windows.Forms.TextBox
        Me.InsBut = New System.Windows.Forms.ToolStripButton
        Me.SaveBut = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator
        Me.HexBut = New System.Windows.Forms.ToolStripButton
        Me.Srchbut = New System.Windows.Forms.ToolStripButton
        Me.DupBut = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator
        Me.ListBut = New System.Windows.Forms.ToolStripButton
        Me.DictStrip = New System.Windows.Forms.ToolStrip
        Me.DictBox = New Vice_Quatelor.DictionaryRTB
        Me.SearchPanel.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DictStrip.SuspendLayout()
        Me.SuspendLayout()
        '
        'DictList
        '
        Me.DictList.FormattingEnabled = True
        Me.DictList.Location = New System.Drawing.Point(5, 29)
        Me.DictList.Name = "DictList"
        Me.DictList.Size = New System.Drawing.Size(202, 82)
        Me.DictList.TabIndex = 6
        '
        'CheckBox1
        '
        Me.CheckBox1.AutoSize = True
        Me.CheckBox1.Location = New System.Drawing.Point(5, 184)
        Me.CheckBox1.Name = "CheckBox1"
        Me.CheckBox1.Size = New System.Drawing.Size(119, 17)
        Me.CheckBox1.TabIndex = 8
        Me.CheckBox1.Text = "White-Backed Text"
        Me.CheckBox1.UseVisualStyleBackColor = True
        '
        'ChangeListItem
        '
        Me.ChangeListItem.ForeColor = System.Drawing.Color.Navy
        Me.ChangeListItem.Location = New System.Drawing.Point(0, 41)
        Me.ChangeListItem.Name = "ChangeListItem"
        Me.ChangeListItem.Size = New System.Drawing.Size(161, 20)
        Me.ChangeListItem.TabIndex = 11
        Me.ChangeListItem.Visible = False
        '
        'CheckBox2
        '
        Me.CheckBox2.AutoSize = True
        Me.CheckBox2.Location = New System.Drawing.Point(130, 184)
        Me.CheckBox2.Name = "CheckBox2"
        Me.CheckBox2.Size = New System.Drawing.Size(74, 17)
        Me.CheckBox2.TabIndex = 9
        Me.CheckBox2.Text = "AutoSave"
        Me.CheckBox2.UseVisualStyleBackColor = True
        '
        'SearchPanel
        '
        Me.SearchPanel.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.SearchPanel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.SearchPanel.Controls.Add(Me.PictureBox1)
        Me.SearchPanel.Controls.Add(Me.SearchBox)
        Me.SearchPanel.Location = New System.Drawing.Point(5, 29)
        Me.SearchPanel.Name = "SearchPanel"
        Me.SearchPanel.Size = New System.Drawing.Size(202, 20)
        Me.SearchPanel.TabIndex = 13
        Me.SearchPanel.Visible = False
        '
        'PictureBox1
        '
        Me.PictureBox1.BackColor = System.Drawing.Color.Transparent
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(0, 1)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(19, 19)
        Me.PictureBox1.TabIndex = 1
        Me.PictureBox1.TabStop = False
        '
        'SearchBox
        '
        Me.SearchBox.Location = New System.Drawing.Point(18, -1)
        Me.SearchBox.Name = "SearchBox"
        Me.SearchBox.Size = New System.Drawing.Size(184, 20)
        Me.SearchBox.TabIndex = 0
        '
        'InsBut
        '
        Me.InsBut.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.InsBut.Enabled = False
        Me.InsBut.Image = CType(resources.GetObject("InsBut.Image"), System.Drawing.Image)
        Me.InsBut.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.InsBut.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.InsBut.Name = "InsBut"
        Me.InsBut.Size = New System.Drawing.Size(23, 22)
        Me.InsBut.Text = "ToolStripButton3"
        Me.InsBut.ToolTipText = "Insert Current ""Word""" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Into the Script"
        '
        'SaveBut
        '
        Me.SaveBut.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.SaveBut.Image = CType(resources.GetObject("SaveBut.Image"), System.Drawing.Image)
        Me.SaveBut.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.SaveBut.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.SaveBut.Name = "SaveBut"
        Me.SaveBut.Size = New System.Drawing.Size(23, 22)
        Me.SaveBut.Text = "ToolStripButton1"
        Me.SaveBut.ToolTipText = Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Save Dictionary information to ROM"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 25)
        '
        'HexBut
        '
        Me.HexBut.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.HexBut.Image = CType(resources.GetObject("HexBut.Image"), System.Drawing.Image)
        Me.HexBut.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.HexBut.Name = "HexBut"
        Me.HexBut.Size = New System.Drawing.Size(23, 22)
        Me.HexBut.Text = "ToolStripButton2"
        Me.HexBut.ToolTipText = "Convert Selection to Hex" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "(This will only work correctly for " & _
            "Alphabet Characters.)"
        '
        'Srchbut
        '
        Me.Srchbut.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.Srchbut.Image = CType(resources.GetObject("Srchbut.Image"), System.Drawing.Image)
        Me.Srchbut.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.Srchbut.Name = "Srchbut"
        Me.Srchbut.Size = New System.Drawing.Size(23, 22)
        Me.Srchbut.Text = "ToolStripButton1"
        Me.Srchbut.ToolTipText = "Search"
        '
        'DupBut
        '
        Me.DupBut.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.DupBut.Enabled = False
        Me.DupBut.Image = CType(resources.GetObject("DupBut.Image"), System.Drawing.Image)
        Me.DupBut.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.DupBut.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.DupBut.Name = "DupBut"
        Me.DupBut.Size = New System.Drawing.Size(23, 22)
        Me.DupBut.Text = "ToolStripButton2"
        Me.DupBut.ToolTipText = "Duplicate Check" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "(Not Implemented)"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 25)
        '
        'ListBut
        '
        Me.ListBut.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ListBut.Image = CType(resources.GetObject("ListBut.Image"), System.Drawing.Image)
        Me.ListBut.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ListBut.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ListBut.Name = "ListBut"
        Me.ListBut.Size = New System.Drawing.Size(23, 22)
        Me.ListBut.Text = "ToolStripButton3"
        Me.ListBut.ToolTipText = "Show/Hide Special Character List"
        '
        'DictStrip
        '
        Me.DictStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.InsBut, Me.SaveBut, Me.ToolStripSeparator1, Me.HexBut, Me.Srchbut, Me.DupBut, Me.ToolStripSeparator2, Me.ListBut})
        Me.DictStrip.Location = New System.Drawing.Point(0, 0)
        Me.DictStrip.Name = "DictStrip"
        Me.DictStrip.Size = New System.Drawing.Size(212, 25)
        Me.DictStrip.TabIndex = 5
        Me.DictStrip.Text = "ToolStrip1"
        '
        'DictBox
        '
        Me.DictBox.CaseSensitive = False
        Me.DictBox.Location = New System.Drawing.Point(5, 117)
        Me.DictBox.Name = "DictBox"
        Me.DictBox.Size = New System.Drawing.Size(195, 61)
        Me.DictBox.TabIndex = 7
        Me.DictBox.Text = ""
        '
        'Dictionary
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(212, 202)
        Me.Controls.Add(Me.SearchPanel)
        Me.Controls.Add(Me.CheckBox2)
        Me.Controls.Add(Me.ChangeListItem)
        Me.Controls.Add(Me.DictBox)
        Me.Controls.Add(Me.CheckBox1)
        Me.Controls.Add(Me.DictList)
        Me.Controls.Add(Me.DictStrip)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Location = New System.Drawing.Point(450, 0)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Dictionary"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Dictionary"
        Me.TopMost = True
        Me.SearchPanel.ResumeLayout(False)
        Me.SearchPanel.PerformLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DictStrip.ResumeLayout(False)
        Me.DictStrip.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents DictList As System.Windows.Forms.ListBox
    Friend WithEvents CheckBox1 As System.Windows.Forms.CheckBox
    Friend WithEvents DictBox As Vice_Quatelor.DictionaryRTB
    Friend WithEvents ChangeListItem As System.Windows.Forms.TextBox
    Friend WithEvents CheckBox2 As System.Windows.Forms.CheckBox
    Friend WithEvents SearchPanel As System.Windows.Forms.Panel
    Friend WithEvents SearchBox As System.Windows.Forms.TextBox
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents InsBut As System.Windows.Forms.ToolStripButton
    Friend WithEvents SaveBut As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents HexBut As System.Windows.Forms.ToolStripButton
    Friend WithEvents Srchbut As System.Windows.Forms.ToolStripButton
    Friend WithEvents DupBut As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ListBut As System.Windows.Forms.ToolStripButton
    Friend WithEvents DictStrip As System.Windows.Forms.ToolStrip
End Class
