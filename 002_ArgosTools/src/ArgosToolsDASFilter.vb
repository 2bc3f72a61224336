' Adds an ArcMap command that asks the user for three numeric thresholds and runs the
' Distance-Azimuth-Speed pass of DrawFilteredData with them. It is enabled only when the copy is
' not an expired demo and SelectedItemsValid accepts the current document. OnClick opens
' FilterForm with the class list switched off and reads MS, SC and MD only if the user confirms.
' The form is disposed afterwards in either case.
Option Strict Off
Option Explicit On

Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.esriSystem
Imports System.Drawing
Public Class ArgosToolsDASFilter
    Implements ESRI.ArcGIS.SystemUI.ICommand
    Private m_pApp As IApplication
    Private m_pDoc As IMxDocument
    Private m_pMap As IMap
    Private pFeatureLayer As IFeatureLayer
    Private m_pExt As IExtensionConfig
    Private m_bitmap As Bitmap
    Private m_hBitmap As IntPtr

#Region "Component Category Registration"
    ''' <summary>
    ''' Runs when the assembly is registered for COM and adds this class to the ArcMap commands
    ''' category.
    ''' </summary>
    <System.Runtime.InteropServices.ComRegisterFunction()> _
    Public Shared Sub Reg(ByVal regKey As String)
        ESRI.ArcGIS.Utility.CATIDs.MxCommands.Register(regKey)
    End Sub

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
            Return "Filter: Distance-Azimuth-Speed"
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
            ' The document is fetched again on each poll, so the check always applies to whichever
            ' document the application has open.
            Dim pDoc As IMxDocument = CType(m_pApp.Document, IMxDocument)
            Return Not (IsDemo() And DateIsExpired()) And SelectedItemsValid(pDoc)
        End Get
    End Property

    Public ReadOnly Property Name() As String Implements ESRI.ArcGIS.SystemUI.ICommand.Name
        Get
            Return "ArgosToolsDASFilter"
        End Get
    End Property


    Public Sub OnClick() Implements ESRI.ArcGIS.SystemUI.ICommand.OnClick
        Dim frm As New FilterForm
        ' The class list is disabled because this call passes an empty string for the classes;
        ' only MS, SC and MD are read from the form.
        frm.LCClassList.Enabled = False
        If frm.ShowDialog = DialogResult.OK Then
            ' Each form value is converted to Double and passed in the order MS, SC, MD. For
            ' example, entries of 80, 15 and 300 reach DrawFilteredData as 80.0, 15.0 and 300.0.
            DrawFilteredData(enumFilterType.DASFilter, m_pApp, "", Convert.ToDouble(frm.MS.Value), Convert.ToDouble(frm.SC.Value), Convert.ToDouble(frm.MD.Value))
        End If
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
            Return "Filter based upon user-set threshold values for Distance-Speed and Angle of travel the PTT "
        End Get
    End Property

    Public ReadOnly Property Tooltip() As String Implements ESRI.ArcGIS.SystemUI.ICommand.Tooltip
        Get
            Return "Filter based upon user-set threshold values for Distance-Speed and Angle of travel the PTT"
        End Get
    End Property
    Public ReadOnly Property Checked() As Boolean Implements ESRI.ArcGIS.SystemUI.ICommand.Checked
        Get

        End Get
    End Property
End Class
