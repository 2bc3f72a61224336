Partial Public Class PreferencesForm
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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents WorkingCatalog As System.Windows.Forms.TextBox
    Friend WithEvents OpenContainer As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents GMTOffset As System.Windows.Forms.NumericUpDown
    Friend WithEvents cCancelButton As System.Windows.Forms.Button
    Friend WithEvents OKButton As System.Windows.Forms.Button
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(PreferencesForm))
        Me.WorkingCatalog = New System.Windows.Forms.TextBox
        Me.OpenContainer = New System.Windows.Forms.Button
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.GMTOffset = New System.Windows.Forms.NumericUpDown
        Me.cCancelButton = New System.Windows.Forms.Button
        Me.OKButton = New System.Windows.Forms.Button
        CType(Me.GMTOffset, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'WorkingCatalog
        '
        Me.WorkingCatalog.Location = New System.Drawing.Point(8, 32)
        Me.WorkingCatalog.Name = "WorkingCatalog"
        Me.WorkingCatalog.Size = New System.Drawing.Size(240, 20)
        Me.WorkingCatalog.TabIndex = 0
        Me.WorkingCatalog.Text = ""
        '
        'OpenContainer
        '
        Me.OpenContainer.Image = CType(resources.GetObject("OpenContainer.Image"), System.Drawing.Image)
        Me.OpenContainer.Location = New System.Drawing.Point(256, 31)
        Me.OpenContainer.Name = "OpenContainer"
        Me.OpenContainer.Size = New System.Drawing.Size(23, 23)
        Me.OpenContainer.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(8, 16)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(160, 16)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Working folder or geodatabase"
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(8, 64)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(120, 16)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "GMT Offset (in hours)"
        '
        'GMTOffset
        '
        Me.GMTOffset.DecimalPlaces = 1
        Me.GMTOffset.Increment = New Decimal(New Integer() {5, 0, 0, 65536})
        Me.GMTOffset.Location = New System.Drawing.Point(8, 84)
        Me.GMTOffset.Maximum = New Decimal(New Integer() {13, 0, 0, 0})
        Me.GMTOffset.Minimum = New Decimal(New Integer() {12, 0, 0, -2147483648})
        Me.GMTOffset.Name = "GMTOffset"
        Me.GMTOffset.Size = New System.Drawing.Size(64, 20)
        Me.GMTOffset.TabIndex = 5
        '
        'cCancelButton
        '
        Me.cCancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cCancelButton.Location = New System.Drawing.Point(208, 112)
        Me.cCancelButton.Name = "cCancelButton"
        Me.cCancelButton.TabIndex = 7
        Me.cCancelButton.Text = "&Cancel"
        '
        'OKButton
        '
        Me.OKButton.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.OKButton.Location = New System.Drawing.Point(128, 112)
        Me.OKButton.Name = "OKButton"
        Me.OKButton.TabIndex = 6
        Me.OKButton.Text = "&Ok"
        '
        'PreferencesForm
        '
        Me.AcceptButton = Me.OKButton
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.cCancelButton
        Me.ClientSize = New System.Drawing.Size(290, 150)
        Me.Controls.Add(Me.cCancelButton)
        Me.Controls.Add(Me.OKButton)
        Me.Controls.Add(Me.GMTOffset)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.OpenContainer)
        Me.Controls.Add(Me.WorkingCatalog)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "PreferencesForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Preferences"
        CType(Me.GMTOffset, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
