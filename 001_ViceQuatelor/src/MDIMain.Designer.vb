<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MDIMain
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
        Me.MainMenu = New System.Windows.Forms.MenuStrip
        Me.WindowsMenu = New System.Windows.Forms.ToolStripMenuItem
        Me.ScriptMenu = New System.Windows.Forms.ToolStripMenuItem
        Me.DictionaryMenu = New System.Windows.Forms.ToolStripMenuItem
        Me.SpecialPanel = New System.Windows.Forms.Panel
        Me.SpecialList = New System.Windows.Forms.ListBox
        Me.MainMenu.SuspendLayout()
        Me.SpecialPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'MainMenu
        '
        Me.MainMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.WindowsMenu})
        Me.MainMenu.Location = New System.Drawing.Point(0, 0)
        Me.MainMenu.Name = "MainMenu"
        Me.MainMenu.Size = New System.Drawing.Size(800, 24)
        Me.MainMenu.TabIndex = 0
        '
        'WindowsMenu
        '
        Me.WindowsMenu.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ScriptMenu, Me.DictionaryMenu})
        Me.WindowsMenu.Name = "WindowsMenu"
        Me.WindowsMenu.Text = "&Windows"
        '
        'ScriptMenu
        '
        Me.ScriptMenu.Name = "ScriptMenu"
        Me.ScriptMenu.Text = "&Script"
        '
        'DictionaryMenu
        '
        Me.DictionaryMenu.Name = "DictionaryMenu"
        Me.DictionaryMenu.Text = "&Dictionary"
        '
        'SpecialPanel
        '
        Me.SpecialPanel.Controls.Add(Me.SpecialList)
        Me.SpecialPanel.Dock = System.Windows.Forms.DockStyle.Right
        Me.SpecialPanel.Name = "SpecialPanel"
        Me.SpecialPanel.Size = New System.Drawing.Size(230, 576)
        Me.SpecialPanel.TabIndex = 1
        Me.SpecialPanel.Visible = False
        '
        'SpecialList
        '
        Me.SpecialList.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpecialList.Items.AddRange(New Object() {"&NL  new line (90)", "&'v  'v (8A)", "&'d  'd (8B)", "&'t  't (8C)", "&'l  'l (8E)", "&'e  'e (8F)", "&'m  'm (93)", "&'r  'r (94)", "&'s  's (5F)", "&..  .. (1C)", "&!!  !! (1B)", "&.]  ."" (92)", "&!]  !"" (1F)", "&_]  .."" (8D)", "*  byte 88", "[  quote (5C)", "}  cry (1E)", "&FF&xx&xx  control, two bytes follow", "&FF&F2&xx  pause of xx", "&0A&xx  dictionary word xx", "&0B&xx  dictionary word 100 + xx", "&10 to &18  # $ % & { | ^ _ `", "&xx  any byte xx"})
        Me.SpecialList.Name = "SpecialList"
        Me.SpecialList.TabIndex = 0
        '
        'MDIMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(800, 600)
        Me.Controls.Add(Me.SpecialPanel)
        Me.Controls.Add(Me.MainMenu)
        Me.IsMdiContainer = True
        Me.MainMenuStrip = Me.MainMenu
        Me.Name = "MDIMain"
        Me.MainMenu.ResumeLayout(False)
        Me.MainMenu.PerformLayout()
        Me.SpecialPanel.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents MainMenu As System.Windows.Forms.MenuStrip
    Friend WithEvents WindowsMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ScriptMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DictionaryMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SpecialPanel As System.Windows.Forms.Panel
    Friend WithEvents SpecialList As System.Windows.Forms.ListBox
End Class
