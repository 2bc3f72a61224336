<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FilterForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents LCClassList As System.Windows.Forms.ComboBox
    Friend WithEvents OkButton As System.Windows.Forms.Button
    Friend WithEvents cCancelButton As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents MS As System.Windows.Forms.NumericUpDown
    Friend WithEvents SC As System.Windows.Forms.NumericUpDown
    Friend WithEvents MD As System.Windows.Forms.NumericUpDown
    Friend WithEvents RemoveLayerFlag As System.Windows.Forms.CheckBox

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.LCClassList = New System.Windows.Forms.ComboBox()
        Me.OkButton = New System.Windows.Forms.Button()
        Me.cCancelButton = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.MS = New System.Windows.Forms.NumericUpDown()
        Me.SC = New System.Windows.Forms.NumericUpDown()
        Me.MD = New System.Windows.Forms.NumericUpDown()
        Me.RemoveLayerFlag = New System.Windows.Forms.CheckBox()
        CType(Me.MS, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SC, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.MD, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(15, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(100, 16)
        Me.Label1.TabIndex = 4
        Me.Label1.Text = "Select LC class"
        '
        'LCClassList
        '
        Me.LCClassList.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.LCClassList.Items.AddRange(New Object() {"Z", "B", "A", "0", "1", "2", "3"})
        Me.LCClassList.Location = New System.Drawing.Point(15, 25)
        Me.LCClassList.Name = "LCClassList"
        Me.LCClassList.Size = New System.Drawing.Size(160, 21)
        Me.LCClassList.TabIndex = 3
        '
        'OkButton
        '
        Me.OkButton.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.OkButton.Location = New System.Drawing.Point(15, 228)
        Me.OkButton.Name = "OkButton"
        Me.OkButton.TabIndex = 5
        Me.OkButton.Text = "&Ok"
        '
        'cCancelButton
        '
        Me.cCancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cCancelButton.Location = New System.Drawing.Point(99, 228)
        Me.cCancelButton.Name = "cCancelButton"
        Me.cCancelButton.TabIndex = 6
        Me.cCancelButton.Text = "Cancel"
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(15, 55)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(129, 16)
        Me.Label2.TabIndex = 10
        Me.Label2.Text = "Maximum speed (km/h)"
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(14, 98)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(100, 16)
        Me.Label3.TabIndex = 11
        Me.Label3.Text = "Speed coefficient"
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(15, 145)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(129, 16)
        Me.Label4.TabIndex = 12
        Me.Label4.Text = "Maximum distance (km)"
        '
        'MS
        '
        Me.MS.DecimalPlaces = 2
        Me.MS.Location = New System.Drawing.Point(16, 71)
        Me.MS.Name = "MS"
        Me.MS.TabIndex = 13
        Me.MS.Value = New Decimal(New Integer() {60, 0, 0, 0})
        '
        'SC
        '
        Me.SC.DecimalPlaces = 2
        Me.SC.Location = New System.Drawing.Point(16, 114)
        Me.SC.Name = "SC"
        Me.SC.TabIndex = 14
        Me.SC.Value = New Decimal(New Integer() {10, 0, 0, 0})
        '
        'MD
        '
        Me.MD.DecimalPlaces = 2
        Me.MD.Increment = New Decimal(New Integer() {50, 0, 0, 0})
        Me.MD.Location = New System.Drawing.Point(16, 160)
        Me.MD.Maximum = New Decimal(New Integer() {100000, 0, 0, 0})
        Me.MD.Name = "MD"
        Me.MD.TabIndex = 15
        Me.MD.ThousandsSeparator = True
        Me.MD.Value = New Decimal(New Integer() {500, 0, 0, 0})
        '
        'RemoveLayerFlag
        '
        Me.RemoveLayerFlag.Location = New System.Drawing.Point(16, 190)
        Me.RemoveLayerFlag.Name = "RemoveLayerFlag"
        Me.RemoveLayerFlag.Size = New System.Drawing.Size(136, 24)
        Me.RemoveLayerFlag.TabIndex = 16
        Me.RemoveLayerFlag.Text = "Remove initial layer(s)"
        '
        'FilterForm
        '
        Me.AcceptButton = Me.OkButton
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.cCancelButton
        Me.ClientSize = New System.Drawing.Size(186, 264)
        Me.Controls.Add(Me.RemoveLayerFlag)
        Me.Controls.Add(Me.MD)
        Me.Controls.Add(Me.SC)
        Me.Controls.Add(Me.MS)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.cCancelButton)
        Me.Controls.Add(Me.OkButton)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.LCClassList)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FilterForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Filters"
        CType(Me.MS, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SC, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.MD, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
