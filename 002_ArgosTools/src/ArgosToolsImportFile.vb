' Imports ARGOS location files as feature classes in the working catalog and runs the ArgosLib
' checks and calculations on them. It then adds each result to the map as a selected layer.
' OnClick reads the chosen files and imports each one into a collection according to its
' extension. It then opens one edit session on the workspace of the first imported class and
' processes every class inside that session. Finally it zooms to the full extent. OnCreate must
' run first because OnClick reads the stored application.
Imports ESRI.ArcGIS.utility
Imports ESRI.ArcGIS.Utility.CATIDs
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.SystemUI
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.esriSystem
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Display



Public Class ArgosToolsImportFile
    Implements ESRI.ArcGIS.SystemUI.ICommand

    Private m_pApp As IApplication
    Private m_pDoc As IMxDocument
    Private m_pMap As IMap
    Private m_pExt As IExtensionConfig
    Private m_bitmap As Bitmap
    Private m_hBitmap As IntPtr


    Public Sub New()
    End Sub
    <System.Runtime.InteropServices.ComRegisterFunctionAttribute()> _
    Public Shared Sub Reg(ByVal regKey As String)
        MxCommands.Register(regKey)
    End Sub
    <System.Runtime.InteropServices.ComUnregisterFunctionAttribute()> _
    Public Shared Sub Unreg(ByVal regKey As String)
        MxCommands.Unregister(regKey)
    End Sub

    Public ReadOnly Property Bitmap() As Integer Implements ESRI.ArcGIS.SystemUI.ICommand.Bitmap
        Get
        End Get
    End Property

    Public ReadOnly Property Caption() As String Implements ESRI.ArcGIS.SystemUI.ICommand.Caption
        Get
            Return "Import ARGOS data"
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
            ' Unlike the recalculate command, this one needs no valid selection; it is disabled
            ' only when both the demo and expiry checks are True.
            Return Not (mdlReg.IsDemo() And mdlReg.DateIsExpired())
        End Get
    End Property

    Public ReadOnly Property Name() As String Implements ESRI.ArcGIS.SystemUI.ICommand.Name
        Get
            Return "ArgosToolsImport"
        End Get
    End Property

    Public Sub OnClick() Implements ESRI.ArcGIS.SystemUI.ICommand.OnClick



        Dim DlgForm As New DialogForm
        ' VB Collection with a 1-based index, filled by the ArgosLib import routines. Its items
        ' are later used as IDataset and IFeatureClass.
        Dim colFiles As New Microsoft.VisualBasic.Collection
        Dim GMTOffset As Double

        'Clear selected layers
        Dim pMxDocument As IMxDocument
        Dim pContentsView As IContentsView
        pMxDocument = CType(m_pApp.Document(), IMxDocument)
        ' The first contents view is cleared here and reused later to select each imported layer,
        ' so only the new layers end up selected.
        pContentsView = pMxDocument.ContentsView(0)

        'Remove tracks from selected
        pContentsView.RemoveFromSelectedItems(pContentsView.SelectedItem)
        Dim pFeatureLayer As IFeatureLayer
        Dim pMap As IMap
        pMap = pMxDocument.FocusMap

        ' If the user cancels the file dialog, nothing is imported and the map is left unchanged.
        If DlgForm.OpenFileDialog.ShowDialog = DialogResult.OK Then


            'Now process files
            Dim strWorkspacePath As String
            Dim strYear As String
            Dim strDefault As String

            Dim pCancelTracker As ITrackCancel = New CancelTracker
            Dim pProgDialogFact As IProgressDialogFactory = New ProgressDialogFactory
            ' Cancel is disabled below, so the dialog only shows progress. It must be hidden on
            ' every exit path after this point.
            Dim pProgDialog As ESRI.ArcGIS.Framework.IProgressDialog2 = pProgDialogFact.Create(pCancelTracker, 0)

            With pProgDialog
                .CancelEnabled = False
                .Animation = esriProgressAnimationTypes.esriProgressSpiral
                .Description = "Parsing in progress. Please wait."

            End With

            ' Every file is imported into this one path. That is why a single edit session taken
            ' from the first class covers all of them.
            strWorkspacePath = mdlArcMapOperations.GetWorkingCatalog()

            Dim Files As String() = DlgForm.OpenFileDialog.FileNames
            DlgForm.OpenFileDialog.Dispose()

            Dim f As String
            For Each f In Files
                Try

                    ' The extension is compared in upper case, so "track.dia" and "TRACK.DIA" both
                    ' match. Other extensions are skipped without adding anything.
                    If UCase(System.IO.Path.GetExtension(f)) = ".DIA" Then
                        ArgosLib.FileImport.ImportDIA(colFiles, f, strWorkspacePath)

                    ElseIf UCase(System.IO.Path.GetExtension(f)) = ".TXT" Then

                        'Ask user for the year of creation of this telnet file
                        Dim fileDate As Date
                        ' The year of the file's last write time becomes the default answer in the
                        ' year prompt.
                        fileDate = System.IO.File.GetLastWriteTime(f)
                        strDefault = CStr(fileDate.Year)

                        strYear = InputBox("Input a Year as 4 digits (YYYY)", "Year", strDefault)

                        ' InputBox returns an empty string on Cancel or on empty input. The whole
                        ' command then stops, so files already imported in this run are not
                        ' analysed or added to the map.
                        If strYear = "" Then
                            pProgDialog.HideDialog()
                            Exit Sub
                        End If

                        ArgosLib.FileImport.ImportTELNET(colFiles, f, strWorkspacePath, strYear)

                    ElseIf UCase(System.IO.Path.GetExtension(f)) = ".CSV" Then
                        ArgosLib.FileImport.ImportCSV(colFiles, f, strWorkspacePath)

                    End If
                Catch ex As Exception
                    ' Any exception during import is reported as an unknown format, and the loop
                    ' goes on with the next file.
                    MsgBox("File " + f + " has the unknown format and cannot be processed", MsgBoxStyle.ApplicationModal + _
                    MsgBoxStyle.Critical + MsgBoxStyle.OKOnly)
                End Try

            Next  'end of for each
            pProgDialog.HideDialog()
            ' If no file produced a feature class, the command returns before any edit session
            ' starts.
            If colFiles.Count = 0 Then
                DlgForm.Dispose()
                Exit Sub
            End If
            'end of open of files


            DlgForm.Dispose()

            Dim pFeatureClass As IFeatureClass
            Dim pWorkspaceEdit As IWorkspaceEdit




                ' colFiles(1) is the first item because the Collection index starts at 1. Its
                ' workspace is taken as the workspace of every imported class.
                pWorkspaceEdit = CType((CType(colFiles(1), IDataset)).Workspace, ESRI.ArcGIS.Geodatabase.IWorkspaceEdit)
                ' Edits are made without undo/redo, and all calculations go into one edit
                ' operation.
                pWorkspaceEdit.StartEditing(False)
                pWorkspaceEdit.StartEditOperation()

                ' The offset is read once and applied to every imported class.
                GMTOffset = mdlArcMapOperations.GetGMTOffset()

                For Each pFeatureClass In colFiles
                    'Now analyse this one
                    Try

                ' Alternatives are checked before Calculate runs on the same class, both with the
                ' flag set to True.
                ArgosLib.Filters.CheckAlternatives(pFeatureClass, True)
                ArgosLib.Filters.Calculate(pFeatureClass, GMTOffset, True)


                    'Automatically add track to the display
                    pFeatureLayer = New FeatureLayer
                    pFeatureLayer.FeatureClass = pFeatureClass
                    pFeatureLayer.Name = pFeatureClass.AliasName
                    pMap.AddLayer(pFeatureLayer)
                    pContentsView.AddToSelectedItems(pFeatureLayer)

                Catch ex As Exception
                    ' If one class fails, its stack trace is shown, its layer is not added, and
                    ' the next class is processed.
                    MsgBox(ex.StackTrace)
                End Try
            Next
                pWorkspaceEdit.StopEditOperation()
                ' Passing True saves the edits made during the session.
                pWorkspaceEdit.StopEditing(True)
                Dim pActvView As IActiveView = CType(pMap, IActiveView)
                ' Zooming to the full extent brings all the new layers into view.
                pActvView.Extent = pActvView.FullExtent
                pActvView.Refresh()

        End If
        DlgForm = Nothing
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
            Return "Imports data from files"
        End Get
    End Property

    Public ReadOnly Property Tooltip() As String Implements ESRI.ArcGIS.SystemUI.ICommand.Tooltip
        Get
            Return "Imports data from files"
        End Get
    End Property

    Public ReadOnly Property Checked() As Boolean Implements ESRI.ArcGIS.SystemUI.ICommand.Checked
        Get
            Return False
        End Get
    End Property
End Class
