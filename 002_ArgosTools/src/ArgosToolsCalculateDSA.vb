' Adds an ArcMap command that recalculates the selected data by passing the ReCalculate filter
' type to mdlArcMapOperations.DrawFilteredData. ArcMap calls OnCreate first with the application
' hook. The stored application is then used by Enabled and OnClick, so neither can run before
' OnCreate.
Imports ESRI.ArcGIS.Utility
Imports ESRI.ArcGIS.Utility.CATIDs
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.SystemUI
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.esriSystem
Imports System.Runtime.InteropServices

Public Class ArgosToolsCalculateDSA
    Implements ESRI.ArcGIS.SystemUI.ICommand

    Private m_pApp As IApplication
    Private m_pDoc As IMxDocument
    Private m_pMap As IMap
    Private pFeatureLayer As IFeatureLayer
    Private m_pExt As IExtensionConfig
    Private m_bitmap As Bitmap
    Private m_hBitmap As IntPtr


    Public Sub New()
    End Sub
    ''' <summary>
    ''' Runs when the assembly is registered for COM and puts the class in ArcMap's commands
    ''' category so it can be placed on menus.
    ''' </summary>
    <System.Runtime.InteropServices.ComRegisterFunctionAttribute()> _
    Public Shared Sub Reg(ByVal regKey As String)
        MxCommands.Register(regKey)
    End Sub
    ''' <summary>
    ''' Removes the class from the same category when the assembly is unregistered.
    ''' </summary>
    <System.Runtime.InteropServices.ComUnregisterFunctionAttribute()> _
    Public Shared Sub Unreg(ByVal regKey As String)
        MxCommands.Unregister(regKey)
    End Sub

    ''' <summary>
    ''' The getter has no Return, so it yields the Integer default of 0 and the command has no icon.
    ''' </summary>
    Public ReadOnly Property Bitmap() As Integer Implements ESRI.ArcGIS.SystemUI.ICommand.Bitmap
        Get
        End Get
    End Property

    Public ReadOnly Property Caption() As String Implements ESRI.ArcGIS.SystemUI.ICommand.Caption
        Get
            Return "Recalculate"
        End Get
    End Property

    Public ReadOnly Property Category() As String Implements ESRI.ArcGIS.SystemUI.ICommand.Category
        Get
            Return "ArgosTools"
        End Get
    End Property

    Public Sub OnCreate(ByVal hook As Object) Implements ESRI.ArcGIS.SystemUI.ICommand.OnCreate
        m_pApp = CType(hook, IApplication)
    End Sub

    Public ReadOnly Property Enabled() As Boolean Implements ESRI.ArcGIS.SystemUI.ICommand.Enabled
        Get
            Dim pDoc As IMxDocument
            ' The document is read on every query, so the state always reflects the document that
            ' is currently open.
            pDoc = CType(m_pApp.Document, IMxDocument)

            ' VB's And does not short-circuit, so all three calls run each time. The command is
            ' disabled when IsDemo and DateIsExpired are both True, or when the selection is not
            ' valid. For example, demo but not expired gives Not(True And False) = True, so the
            ' command is enabled if the selection is valid.
            Return Not (mdlReg.IsDemo() And mdlReg.DateIsExpired()) And mdlArcMapOperations.SelectedItemsValid(pDoc)

        End Get
    End Property

    Public ReadOnly Property Name() As String Implements ESRI.ArcGIS.SystemUI.ICommand.Name
        Get
            Return "ArgosToolsCalculateDSA"
        End Get
    End Property

    Public Sub OnClick() Implements ESRI.ArcGIS.SystemUI.ICommand.OnClick

        ' The empty string and the three numbers are passed to DrawFilteredData unchanged, and
        ' their meaning is set there.
        mdlArcMapOperations.DrawFilteredData(mdlArcMapOperations.enumFilterType.ReCalculate, m_pApp, "", 60, 10, 500)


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
            Return "Recalculates distances, speeds, angles and local time"
        End Get
    End Property

    Public ReadOnly Property Tooltip() As String Implements ESRI.ArcGIS.SystemUI.ICommand.Tooltip
        Get
            Return "Reclculates distances, speeds, angles and local time"
        End Get
    End Property

    Public ReadOnly Property Checked() As Boolean Implements ESRI.ArcGIS.SystemUI.ICommand.Checked
        Get
            ' The command is never shown as checked.
            Return False
        End Get
    End Property
End Class
