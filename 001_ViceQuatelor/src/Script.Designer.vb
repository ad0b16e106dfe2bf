<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Script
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

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.ScriptStrip = New System.Windows.Forms.ToolStrip
        Me.SaveBut = New System.Windows.Forms.ToolStripButton
        Me.InsertBut = New System.Windows.Forms.ToolStripButton
        Me.ScriptList = New System.Windows.Forms.ListBox
        Me.ChangeListItem = New System.Windows.Forms.TextBox
        Me.BlockNum = New System.Windows.Forms.NumericUpDown
        Me.LengthLabel = New System.Windows.Forms.Label
        Me.JPreCheck = New System.Windows.Forms.CheckBox
        Me.ScriptRTB = New ScriptRTB
        Me.PreBox = New System.Windows.Forms.TextBox
        Me.Render = New System.Windows.Forms.PictureBox
        Me.ScriptStrip.SuspendLayout()
        CType(Me.BlockNum, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Render, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ScriptStrip
        '
        Me.ScriptStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SaveBut, Me.InsertBut})
        Me.ScriptStrip.Location = New System.Drawing.Point(0, 0)
        Me.ScriptStrip.Name = "ScriptStrip"
        Me.ScriptStrip.Size = New System.Drawing.Size(640, 25)
        Me.ScriptStrip.TabIndex = 0
        '
        'SaveBut
        '
        Me.SaveBut.Name = "SaveBut"
        Me.SaveBut.Text = "Save Block"
        Me.SaveBut.ToolTipText = "Save this block to ROM"
        '
        'InsertBut
        '
        Me.InsertBut.Enabled = False
        Me.InsertBut.Name = "InsertBut"
        Me.InsertBut.Text = "Insert Word"
        Me.InsertBut.ToolTipText = "Insert the Dictionary's current ""Word"""
        '
        'ScriptList
        '
        Me.ScriptList.FormattingEnabled = True
        Me.ScriptList.Location = New System.Drawing.Point(5, 30)
        Me.ScriptList.Name = "ScriptList"
        Me.ScriptList.Size = New System.Drawing.Size(150, 290)
        Me.ScriptList.TabIndex = 1
        '
        'ChangeListItem
        '
        Me.ChangeListItem.ForeColor = System.Drawing.Color.Navy
        Me.ChangeListItem.Location = New System.Drawing.Point(5, 30)
        Me.ChangeListItem.Name = "ChangeListItem"
        Me.ChangeListItem.Size = New System.Drawing.Size(150, 20)
        Me.ChangeListItem.TabIndex = 8
        Me.ChangeListItem.Visible = False
        '
        'BlockNum
        '
        Me.BlockNum.Location = New System.Drawing.Point(165, 30)
        Me.BlockNum.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.BlockNum.Name = "BlockNum"
        Me.BlockNum.Size = New System.Drawing.Size(60, 20)
        Me.BlockNum.TabIndex = 2
        Me.BlockNum.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'LengthLabel
        '
        Me.LengthLabel.Location = New System.Drawing.Point(235, 32)
        Me.LengthLabel.Name = "LengthLabel"
        Me.LengthLabel.Size = New System.Drawing.Size(150, 18)
        Me.LengthLabel.TabIndex = 3
        '
        'JPreCheck
        '
        Me.JPreCheck.AutoSize = True
        Me.JPreCheck.Location = New System.Drawing.Point(400, 31)
        Me.JPreCheck.Name = "JPreCheck"
        Me.JPreCheck.TabIndex = 4
        Me.JPreCheck.Text = "Japanese Preview"
        '
        'ScriptRTB
        '
        Me.ScriptRTB.Location = New System.Drawing.Point(165, 55)
        Me.ScriptRTB.Name = "ScriptRTB"
        Me.ScriptRTB.Size = New System.Drawing.Size(470, 90)
        Me.ScriptRTB.TabIndex = 5
        Me.ScriptRTB.Text = ""
        '
        'PreBox
        '
        Me.PreBox.Location = New System.Drawing.Point(165, 150)
        Me.PreBox.Multiline = True
        Me.PreBox.Name = "PreBox"
        Me.PreBox.ReadOnly = True
        Me.PreBox.Size = New System.Drawing.Size(470, 75)
        Me.PreBox.TabIndex = 6
        '
        'Render
        '
        Me.Render.Location = New System.Drawing.Point(165, 230)
        Me.Render.Name = "Render"
        Me.Render.Size = New System.Drawing.Size(470, 90)
        Me.Render.TabIndex = 7
        Me.Render.TabStop = False
        '
        'Script
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(640, 325)
        Me.Controls.Add(Me.ChangeListItem)
        Me.Controls.Add(Me.Render)
        Me.Controls.Add(Me.PreBox)
        Me.Controls.Add(Me.ScriptRTB)
        Me.Controls.Add(Me.JPreCheck)
        Me.Controls.Add(Me.LengthLabel)
        Me.Controls.Add(Me.BlockNum)
        Me.Controls.Add(Me.ScriptList)
        Me.Controls.Add(Me.ScriptStrip)
        Me.Name = "Script"
        Me.Text = "Script"
        Me.ScriptStrip.ResumeLayout(False)
        Me.ScriptStrip.PerformLayout()
        CType(Me.BlockNum, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Render, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ScriptStrip As System.Windows.Forms.ToolStrip
    Friend WithEvents SaveBut As System.Windows.Forms.ToolStripButton
    Friend WithEvents InsertBut As System.Windows.Forms.ToolStripButton
    Friend WithEvents ScriptList As System.Windows.Forms.ListBox
    Friend WithEvents ChangeListItem As System.Windows.Forms.TextBox
    Friend WithEvents BlockNum As System.Windows.Forms.NumericUpDown
    Friend WithEvents LengthLabel As System.Windows.Forms.Label
    Friend WithEvents JPreCheck As System.Windows.Forms.CheckBox
    Friend WithEvents ScriptRTB As ScriptRTB
    Friend WithEvents PreBox As System.Windows.Forms.TextBox
    Friend WithEvents Render As System.Windows.Forms.PictureBox
End Class
