''' <summary>
''' The about box: the extension's name and description, and the state of the licence.
''' </summary>
Public Class AboutForm

    Private Sub AboutForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim ext As New ArgosToolsExt
        Me.Text = "About " & ext.ProductName
        ProductLabel.Text = ext.ProductName
        DescriptionLabel.Text = ext.Description
        If Not IsDemo() Then
            LicenceLabel.Text = "Registered version"
        ElseIf DateIsExpired() Then
            LicenceLabel.Text = "Demo version: the time of the limited version has expired"
        Else
            LicenceLabel.Text = "Demo version: " & DaysLeft() & " days left"
        End If
    End Sub

End Class
