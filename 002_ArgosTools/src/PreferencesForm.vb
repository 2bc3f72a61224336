' Form for two settings stored under a key in HKEY_LOCAL_MACHINE: the working catalog path and the
' GMT offset. Load reads both values with defaults and creates the key if it is missing. OK writes
' them back. The offset is stored as an integer holding ten times the value shown.
Option Strict On
Option Explicit On

Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.Geodatabase
Imports Microsoft.Win32
Imports ArgosLib
Imports System

Partial Public Class PreferencesForm

    Private Const AppROOT As String = "SOFTWARE\\DrasaTec\\ArgosTools"

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

    Private Sub OpenContainer_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles OpenContainer.Click
        Dim pGxDialog As IGxDialog = New GxDialog
        Dim pFilter As IGxObjectFilter = New GxFilterContainers

        pGxDialog.ObjectFilter = pFilter
        pGxDialog.Title = "Select folder or personal geodatabase"
        pGxDialog.ButtonCaption = "Select"

        Dim GxContainer As ESRI.ArcGIS.Catalog.IEnumGxObject
        ' DoModalOpen returns True when the user selects an item, and the full name of the first
        ' selected object goes into the text box.
        If pGxDialog.DoModalOpen(0, GxContainer) = True Then
            WorkingCatalog.Text = GxContainer.Next.FullName

        End If


    End Sub

    Private Sub PreferencesForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim MyKey As RegistryKey

        MyKey = Registry.LocalMachine.OpenSubKey(AppROOT, True)

        'Read the values from the registry
        If MyKey Is Nothing Then
            MyKey = Registry.LocalMachine.CreateSubKey(AppROOT)
        End If

        ' Defaults to "c:\Argos" when the value is absent.
        WorkingCatalog.Text = CStr(MyKey.GetValue("WorkingCatalog", "c:\Argos"))
        ' A stored 55 becomes 55 / 10 = 5.5 in the control, and an absent value gives 0.
        GMTOffset.Value = CDec(CInt(MyKey.GetValue("GMTOffset", 0)) / 10)
        MyKey.Close()
    End Sub

  
    Private Sub GMTOffset_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles GMTOffset.Validating

        ' Keeps the offset within -12 to 13.
        If GMTOffset.Value > 13 Then GMTOffset.Value = 13
        If GMTOffset.Value < -12 Then GMTOffset.Value = -12

    End Sub

    Private Sub OKButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles OKButton.Click
        Dim MyKey As RegistryKey

        MyKey = Registry.LocalMachine.OpenSubKey(AppROOT, True)

        'write the values to the registry
        MyKey.SetValue("WorkingCatalog", WorkingCatalog.Text)
        ' 5.5 is stored as 55. CInt rounds halves to even, so 0.25 × 10 = 2.5 is stored as 2.
        MyKey.SetValue("GMTOffset", CInt(GMTOffset.Value * 10))
        MyKey.Close()
    End Sub
End Class
