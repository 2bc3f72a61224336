Imports System.Windows.Forms

''' <summary>
''' Hosts only a multi-select picker for DIA, Telnet and delimited files.
''' </summary>
Public Class DialogForm

    Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

End Class
