Imports System.ComponentModel
Imports System.Configuration.Install
Imports System.Diagnostics
Imports System.Collections
Imports System.Runtime.InteropServices

''' <summary>
''' RunInstaller(True) lets setup programs and InstallUtil find and run this class.
''' </summary>
<RunInstaller(True)> Public Class Installer
    Inherits System.Configuration.Install.Installer

    Public Sub New()
        MyBase.New()

        'This call is required by the Component Designer.
        InitializeComponent()

        'Add any initialization code after the InitializeComponent() call

    End Sub

    'Installer overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer. 
    'Do not modify it using the code editor.
    <DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
    End Sub

    Public Overrides Sub Install(ByVal stateSaver As System.Collections.IDictionary)
        MyBase.Install(stateSaver)

        Dim rs As New Runtime.InteropServices.RegistrationServices
        ' SetCodeBase records the assembly path, so COM can load it from its install folder.
        ' Registering also runs each command's Reg.
        rs.RegisterAssembly(Me.GetType.Assembly, AssemblyRegistrationFlags.SetCodeBase)

        'Set the install-date of the utility
        SetInstallDate()
    End Sub

    Public Overrides Sub Uninstall(ByVal savedState As System.Collections.IDictionary)
        MyBase.Uninstall(savedState)

        'De-register the assembly
        Dim rs As New Runtime.InteropServices.RegistrationServices
        ' Unregistering runs each command's Unreg, which removes the commands from the ArcMap
        ' category.
        rs.UnregisterAssembly(Me.GetType.Assembly)
    End Sub


End Class
