<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.dataTextBox = New System.Windows.Forms.TextBox
        Me.mainMenu1 = New System.Windows.Forms.MainMenu(Me.components)
        Me.exitMenuItem = New System.Windows.Forms.MenuItem
        Me.menuItem2 = New System.Windows.Forms.MenuItem
        Me.registerMenuItem = New System.Windows.Forms.MenuItem
        Me.unregisterMenuItem = New System.Windows.Forms.MenuItem
        Me.MenuItem6 = New System.Windows.Forms.MenuItem
        Me.aboutMenuItem = New System.Windows.Forms.MenuItem
        Me.logListBox = New System.Windows.Forms.ListBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.HexCheckBox = New System.Windows.Forms.CheckBox
        Me.startMenuItem = New System.Windows.Forms.MenuItem
        Me.sendMenuItem = New System.Windows.Forms.MenuItem
        Me.SuspendLayout()
        '
        'dataTextBox
        '
        Me.dataTextBox.Location = New System.Drawing.Point(10, 235)
        Me.dataTextBox.Name = "dataTextBox"
        Me.dataTextBox.Size = New System.Drawing.Size(168, 20)
        Me.dataTextBox.TabIndex = 7
        '
        'mainMenu1
        '
        Me.mainMenu1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.exitMenuItem, Me.menuItem2})
        '
        'exitMenuItem
        '
        Me.exitMenuItem.Index = 0
        Me.exitMenuItem.Text = "Exit"
        '
        'menuItem2
        '
        Me.menuItem2.Index = 1
        Me.menuItem2.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.registerMenuItem, Me.unregisterMenuItem, Me.startMenuItem, Me.sendMenuItem, Me.MenuItem6, Me.aboutMenuItem})
        Me.menuItem2.Text = "Menu"
        '
        'registerMenuItem
        '
        Me.registerMenuItem.Index = 0
        Me.registerMenuItem.Text = "Register"
        '
        'unregisterMenuItem
        '
        Me.unregisterMenuItem.Index = 1
        Me.unregisterMenuItem.Text = "Unregister"
        '
        'MenuItem6
        '
        Me.MenuItem6.Index = 4
        Me.MenuItem6.Text = "-"
        '
        'aboutMenuItem
        '
        Me.aboutMenuItem.Index = 5
        Me.aboutMenuItem.Text = "About"
        '
        'logListBox
        '
        Me.logListBox.Location = New System.Drawing.Point(10, 44)
        Me.logListBox.Name = "logListBox"
        Me.logListBox.Size = New System.Drawing.Size(229, 186)
        Me.logListBox.TabIndex = 6
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(5, 22)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(237, 20)
        Me.Label2.TabIndex = 9
        Me.Label2.Text = "Log Info______________________"
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(2, 4)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(240, 15)
        Me.Label1.TabIndex = 10
        Me.Label1.Text = "Fendanex.com - SerialMagic test application"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'HexCheckBox
        '
        Me.HexCheckBox.Location = New System.Drawing.Point(184, 237)
        Me.HexCheckBox.Name = "HexCheckBox"
        Me.HexCheckBox.Size = New System.Drawing.Size(53, 20)
        Me.HexCheckBox.TabIndex = 8
        Me.HexCheckBox.Text = "HEX"
        '
        'startMenuItem
        '
        Me.startMenuItem.Index = 2
        Me.startMenuItem.Text = "Start"
        '
        'sendMenuItem
        '
        Me.sendMenuItem.Index = 3
        Me.sendMenuItem.Text = "Send"
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(247, 260)
        Me.Controls.Add(Me.dataTextBox)
        Me.Controls.Add(Me.logListBox)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.HexCheckBox)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Menu = Me.mainMenu1
        Me.Name = "Form1"
        Me.Text = "DirectDataTest"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents dataTextBox As System.Windows.Forms.TextBox
    Private WithEvents mainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents exitMenuItem As System.Windows.Forms.MenuItem
    Friend WithEvents menuItem2 As System.Windows.Forms.MenuItem
    Friend WithEvents registerMenuItem As System.Windows.Forms.MenuItem
    Friend WithEvents unregisterMenuItem As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem6 As System.Windows.Forms.MenuItem
    Friend WithEvents aboutMenuItem As System.Windows.Forms.MenuItem
    Friend WithEvents logListBox As System.Windows.Forms.ListBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents HexCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents startMenuItem As System.Windows.Forms.MenuItem
    Friend WithEvents sendMenuItem As System.Windows.Forms.MenuItem

End Class
