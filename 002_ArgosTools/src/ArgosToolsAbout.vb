' Provides an ArcMap command that opens a modal about box and, when the tool is loaded, warns if
' the limited version has run out. ArcMap passes the application to OnCreate, which stores it and
' runs the expiry check; OnClick then shows AboutForm and disposes it. The other members only
' return fixed text or defaults. Enabled is True without condition, so the about box can still be
' opened after the demo has expired.
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.esriSystem
Imports System.Drawing
Public Class ArgosToolsAbout
    Implements ESRI.ArcGIS.SystemUI.ICommand
    Private m_pApp As IApplication
    Private m_pDoc As IMxDocument
    Private m_pMap As IMap
    Private m_pExt As IExtensionConfig
    Private m_bitmap As Bitmap
    Private m_hBitmap As IntPtr

#Region "Component Category Registration"
    ''' <summary>
    ''' Runs during COM registration and adds the class to the ArcMap commands component category,
    ''' so ArcMap can list it and place it on a toolbar.
    ''' </summary>
    <System.Runtime.InteropServices.ComRegisterFunction()> _
    Public Shared Sub Reg(ByVal regKey As String)
        ESRI.ArcGIS.Utility.CATIDs.MxCommands.Register(regKey)
    End Sub

    ''' <summary>
    ''' Mirrors Reg and removes the class from that category when the assembly is unregistered.
    ''' </summary>
    <System.Runtime.InteropServices.ComUnregisterFunction()> _
    Public Shared Sub Unreg(ByVal regKey As String)
        ESRI.ArcGIS.Utility.CATIDs.MxCommands.Unregister(regKey)
    End Sub

#End Region


    Public Sub New()
    End Sub


    ''' <summary>
    ''' An empty getter returns the Integer default 0, so no bitmap handle is supplied.
    ''' </summary>
    Public ReadOnly Property Bitmap() As Integer Implements ESRI.ArcGIS.SystemUI.ICommand.Bitmap
        Get

        End Get
    End Property

    Public ReadOnly Property Caption() As String Implements ESRI.ArcGIS.SystemUI.ICommand.Caption
        Get
            Return "About"
        End Get
    End Property

    Public ReadOnly Property Category() As String Implements ESRI.ArcGIS.SystemUI.ICommand.Category
        Get
            Return "ArgosTools"
        End Get
    End Property

    Public Sub OnCreate(ByVal hook As Object) Implements ESRI.ArcGIS.SystemUI.ICommand.OnCreate
        m_pApp = CType(hook, ESRI.ArcGIS.Framework.IApplication)
        ' VB's And does not short-circuit, so both checks always run; the warning appears only
        ' when the copy is a demo and its date has passed.
        If DateIsExpired() And IsDemo() Then
            MsgBox("Time of the limited version has expired." & vbCrLf & "Please, register to get the unlimited version", MsgBoxStyle.Exclamation, "Argos-Tools")
        End If
    End Sub

    Public ReadOnly Property Enabled() As Boolean Implements ESRI.ArcGIS.SystemUI.ICommand.Enabled
        Get
            Return True
        End Get
    End Property

    Public ReadOnly Property Name() As String Implements ESRI.ArcGIS.SystemUI.ICommand.Name
        Get
            Return "ArgosToolsAbout"
        End Get
    End Property

    Public Sub OnClick() Implements ESRI.ArcGIS.SystemUI.ICommand.OnClick
        Dim frm As New AboutForm
        frm.ShowDialog()
        ' ShowDialog does not dispose the form when it closes, so it is released here.
        frm.Dispose()

    End Sub

    Public ReadOnly Property HelpContextID() As Integer Implements ESRI.ArcGIS.SystemUI.ICommand.HelpContextID
        Get

        End Get
    End Property

    Public ReadOnly Property HelpFile() As String Implements ESRI.ArcGIS.SystemUI.ICommand.HelpFile
        Get

        End Get
    End Property

    Public ReadOnly Property Message() As String Implements ESRI.ArcGIS.SystemUI.ICommand.Message
        Get
            Return "About"
        End Get
    End Property

    Public ReadOnly Property Tooltip() As String Implements ESRI.ArcGIS.SystemUI.ICommand.Tooltip
        Get
            Return "About"
        End Get
    End Property

    Public ReadOnly Property Checked() As Boolean Implements ESRI.ArcGIS.SystemUI.ICommand.Checked
        Get

        End Get
    End Property
End Class
