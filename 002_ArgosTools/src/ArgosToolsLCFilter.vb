' Adds an ArcMap command that lets the user pick location classes in FilterForm and then runs the
' LC pass of DrawFilteredData on the current data with that choice. OnCreate stores the
' application. Enabled works out availability from the demo-expiry check and from
' SelectedItemsValid on the current document, and OnClick drives the dialog. Only the class list
' stays usable in the dialog, so the chosen classes are the only user input this command passes
' on.
Option Strict Off
Option Explicit On

Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.esriSystem
Imports System.Drawing
Public Class ArgosToolsLCFilter
    Implements ESRI.ArcGIS.SystemUI.ICommand
    ''' <summary>
    ''' Holds the hook from OnCreate; Enabled dereferences it, so it must be set before the first
    ''' poll.
    ''' </summary>
    Private m_pApp As IApplication
    Private m_pDoc As IMxDocument
    Private m_pMap As IMap
    Private pFeatureLayer As IFeatureLayer
    Private m_pExt As IExtensionConfig
    Private m_bitmap As Bitmap
    Private m_hBitmap As IntPtr

#Region "Component Category Registration"
    <System.Runtime.InteropServices.ComRegisterFunction()> _
    Public Shared Sub Reg(ByVal regKey As String)
        ESRI.ArcGIS.Utility.CATIDs.MxCommands.Register(regKey)
    End Sub

    ''' <summary>
    ''' Undoes Reg when the assembly is unregistered, removing the class from the ArcMap commands
    ''' category.
    ''' </summary>
    <System.Runtime.InteropServices.ComUnregisterFunction()> _
    Public Shared Sub Unreg(ByVal regKey As String)
        ESRI.ArcGIS.Utility.CATIDs.MxCommands.Unregister(regKey)
    End Sub

#End Region


    Public Sub New()
    End Sub


    Public ReadOnly Property Bitmap() As Integer Implements ESRI.ArcGIS.SystemUI.ICommand.Bitmap
        Get

        End Get
    End Property

    Public ReadOnly Property Caption() As String Implements ESRI.ArcGIS.SystemUI.ICommand.Caption
        Get
            Return "Filter: LC-based"
        End Get
    End Property

    Public ReadOnly Property Category() As String Implements ESRI.ArcGIS.SystemUI.ICommand.Category
        Get
            Return "ArgosTools"
        End Get
    End Property


    Public Sub OnCreate(ByVal hook As Object) Implements ESRI.ArcGIS.SystemUI.ICommand.OnCreate
        m_pApp = CType(hook, ESRI.ArcGIS.Framework.IApplication)
    End Sub

    Public ReadOnly Property Enabled() As Boolean Implements ESRI.ArcGIS.SystemUI.ICommand.Enabled
        Get
            Dim pDoc As IMxDocument = CType(m_pApp.Document, IMxDocument)
            Return Not (IsDemo() And DateIsExpired()) And SelectedItemsValid(pDoc)
        End Get
    End Property

    Public ReadOnly Property Name() As String Implements ESRI.ArcGIS.SystemUI.ICommand.Name
        Get
            Return "ArgosToolsLCFilter"
        End Get
    End Property

    Public Sub OnClick() Implements ESRI.ArcGIS.SystemUI.ICommand.OnClick
        Dim frm As New FilterForm
        ' MS, SC and MD are disabled because this command never reads their values from the form.
        frm.MS.Enabled = False
        frm.SC.Enabled = False
        frm.MD.Enabled = False
        If frm.ShowDialog = DialogResult.OK Then
            ' SortoutList carries the chosen classes. The fixed 60, 10 and 500 sit in the slots
            ' where the other filters pass MS, SC and MD. A cancelled dialog runs nothing.
            DrawFilteredData(enumFilterType.LCFilter, m_pApp, frm.SortoutList, 60, 10, 500)
        End If
        ' Reached after OK and after cancel alike; closing a form opened with ShowDialog does not
        ' dispose it, so it is released here.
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
            Return "Filter based upon the Argos class (LC class)"
        End Get
    End Property

    Public ReadOnly Property Tooltip() As String Implements ESRI.ArcGIS.SystemUI.ICommand.Tooltip
        Get
            Return "Filter based upon the Argos class (LC class)"
        End Get
    End Property
    ''' <summary>
    ''' Empty getter, so the command always reports unchecked (False).
    ''' </summary>
    Public ReadOnly Property Checked() As Boolean Implements ESRI.ArcGIS.SystemUI.ICommand.Checked
        Get

        End Get
    End Property
End Class
