<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PreferencesDialog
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
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.OK_Button = New System.Windows.Forms.Button()
        Me.Cancel_Button = New System.Windows.Forms.Button()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.SeriesPerReadLabel = New System.Windows.Forms.Label()
        Me.SeriesPerRead = New System.Windows.Forms.TextBox()
        Me.MnemonicLabel = New System.Windows.Forms.Label()
        Me.MaxSearchResults = New System.Windows.Forms.TextBox()
        Me.MaxSearchResultsLabel = New System.Windows.Forms.Label()
        Me.Mnemonic = New System.Windows.Forms.ComboBox()
        Me.TimeoutLabel = New System.Windows.Forms.Label()
        Me.Timeout = New System.Windows.Forms.TextBox()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.OK_Button, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Cancel_Button, 1, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(87, 240)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(146, 29)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'OK_Button
        '
        Me.OK_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.OK_Button.Location = New System.Drawing.Point(3, 3)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(67, 23)
        Me.OK_Button.TabIndex = 0
        Me.OK_Button.Text = "OK"
        '
        'Cancel_Button
        '
        Me.Cancel_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Location = New System.Drawing.Point(76, 3)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(67, 23)
        Me.Cancel_Button.TabIndex = 1
        Me.Cancel_Button.Text = "Cancel"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.SeriesPerReadLabel)
        Me.GroupBox1.Controls.Add(Me.SeriesPerRead)
        Me.GroupBox1.Controls.Add(Me.MnemonicLabel)
        Me.GroupBox1.Controls.Add(Me.MaxSearchResults)
        Me.GroupBox1.Controls.Add(Me.MaxSearchResultsLabel)
        Me.GroupBox1.Controls.Add(Me.Mnemonic)
        Me.GroupBox1.Controls.Add(Me.TimeoutLabel)
        Me.GroupBox1.Controls.Add(Me.Timeout)
        Me.GroupBox1.Location = New System.Drawing.Point(13, 13)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(296, 207)
        Me.GroupBox1.TabIndex = 1
        Me.GroupBox1.TabStop = False
        '
        'SeriesPerReadLabel
        '
        Me.SeriesPerReadLabel.AutoSize = True
        Me.SeriesPerReadLabel.Location = New System.Drawing.Point(19, 118)
        Me.SeriesPerReadLabel.Name = "SeriesPerReadLabel"
        Me.SeriesPerReadLabel.Size = New System.Drawing.Size(116, 13)
        Me.SeriesPerReadLabel.TabIndex = 14
        Me.SeriesPerReadLabel.Text = "Series per read request"
        '
        'SeriesPerRead
        '
        Me.SeriesPerRead.Location = New System.Drawing.Point(198, 114)
        Me.SeriesPerRead.Name = "SeriesPerRead"
        Me.SeriesPerRead.Size = New System.Drawing.Size(73, 20)
        Me.SeriesPerRead.TabIndex = 2
        '
        'MnemonicLabel
        '
        Me.MnemonicLabel.AutoSize = True
        Me.MnemonicLabel.Location = New System.Drawing.Point(19, 24)
        Me.MnemonicLabel.Name = "MnemonicLabel"
        Me.MnemonicLabel.Size = New System.Drawing.Size(113, 13)
        Me.MnemonicLabel.TabIndex = 12
        Me.MnemonicLabel.Text = "Preferred Series Name"
        '
        'MaxSearchResults
        '
        Me.MaxSearchResults.Location = New System.Drawing.Point(198, 70)
        Me.MaxSearchResults.Name = "MaxSearchResults"
        Me.MaxSearchResults.Size = New System.Drawing.Size(73, 20)
        Me.MaxSearchResults.TabIndex = 1
        '
        'MaxSearchResultsLabel
        '
        Me.MaxSearchResultsLabel.AutoSize = True
        Me.MaxSearchResultsLabel.Location = New System.Drawing.Point(19, 73)
        Me.MaxSearchResultsLabel.Name = "MaxSearchResultsLabel"
        Me.MaxSearchResultsLabel.Size = New System.Drawing.Size(173, 13)
        Me.MaxSearchResultsLabel.TabIndex = 10
        Me.MaxSearchResultsLabel.Text = "Max Series returned during Search:"
        '
        'Mnemonic
        '
        Me.Mnemonic.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.Mnemonic.FormattingEnabled = True
        Me.Mnemonic.Items.AddRange(New Object() {"DRI Mnemonic", "WEFA Mnemonic"})
        Me.Mnemonic.Location = New System.Drawing.Point(158, 21)
        Me.Mnemonic.Name = "Mnemonic"
        Me.Mnemonic.Size = New System.Drawing.Size(113, 21)
        Me.Mnemonic.TabIndex = 0
        '
        'TimeoutLabel
        '
        Me.TimeoutLabel.AutoSize = True
        Me.TimeoutLabel.Location = New System.Drawing.Point(19, 163)
        Me.TimeoutLabel.Name = "TimeoutLabel"
        Me.TimeoutLabel.Size = New System.Drawing.Size(165, 13)
        Me.TimeoutLabel.TabIndex = 8
        Me.TimeoutLabel.Text = "Connection Timeout (in seconds):"
        '
        'Timeout
        '
        Me.Timeout.Location = New System.Drawing.Point(198, 160)
        Me.Timeout.Name = "Timeout"
        Me.Timeout.Size = New System.Drawing.Size(73, 20)
        Me.Timeout.TabIndex = 3
        '
        'PreferencesDialog
        '
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(321, 295)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "PreferencesDialog"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "GARRALIN Magellan Preferences"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents MnemonicLabel As System.Windows.Forms.Label
    Friend WithEvents MaxSearchResults As System.Windows.Forms.TextBox
    Friend WithEvents MaxSearchResultsLabel As System.Windows.Forms.Label
    Friend WithEvents Mnemonic As System.Windows.Forms.ComboBox
    Friend WithEvents TimeoutLabel As System.Windows.Forms.Label
    Friend WithEvents Timeout As System.Windows.Forms.TextBox
    Friend WithEvents SeriesPerReadLabel As System.Windows.Forms.Label
    Friend WithEvents SeriesPerRead As System.Windows.Forms.TextBox

End Class
