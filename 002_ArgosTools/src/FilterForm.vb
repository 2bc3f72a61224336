' Lets the user pick a class from a list, three numeric settings and a layer-removal flag, and
' keeps them in a fixed key under HKEY_LOCAL_MACHINE. Loading reads the saved values, or creates
' the key if it is absent, and then builds the sortout list. The list is rebuilt whenever the user
' commits a new selection and is exposed read-only, while the OK button writes the current values
' back to the key.
Imports System.Drawing
Imports System.Windows.Forms
Imports Microsoft.Win32
Public Class FilterForm

#Region "Class Variables and Constructor"


#End Region

#Region "Vars & Properties"
    ''' <summary>
    ''' Stays empty until CreateSortoutList runs, which on load happens only when the registry key
    ''' already existed.
    ''' </summary>
    Private sSortoutList As String = ""
#End Region

#Region "Registry keys"
    Private Const RegRoot As String = "SOFTWARE\\DrasaTec\\ArgosTools"
#End Region

    Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    Public ReadOnly Property SortoutList() As Object
        Get
            Return sSortoutList
        End Get
    End Property

    Private Sub FilterForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Get Key
        LCClassList.Text = "Z"
        Dim rk As RegistryKey = Registry.LocalMachine.OpenSubKey(RegRoot, True)
        If rk Is Nothing Then
            Registry.LocalMachine.CreateSubKey(RegRoot).Close()
        Else
            LCClassList.Text = rk.GetValue("LC", "Z")
            MS.Value = rk.GetValue("MS", 60)
            SC.Value = rk.GetValue("SC", 10)
            MD.Value = rk.GetValue("MD", 500)
            RemoveLayerFlag.Checked = rk.GetValue("RemoveLayers", False)
            CreateSortoutList()
            rk.Close()
        End If
    End Sub

    ''' <summary>
    ''' Joins the selected item and every item after it as single-quoted, comma-separated text; with
    ''' items A, B, C and B selected this gives 'B','C'.
    ''' </summary>
    Private Sub CreateSortoutList()
        Dim iIndex
        iIndex = Me.LCClassList.SelectedIndex
        sSortoutList = "'"c & Me.LCClassList.Items(iIndex) & "'"c
        ' The Byte loop counter limits the indexes this loop can reach to 255.
        For index As Byte = iIndex + 1 To Me.LCClassList.Items.Count - 1
            sSortoutList = sSortoutList & "," & "'" & Me.LCClassList.Items(index) & "'"c
        Next
    End Sub

    Private Sub LCClassList_SelectionChangeCommitted(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LCClassList.SelectionChangeCommitted
        CreateSortoutList()
    End Sub

    Private Sub OkButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OkButton.Click
        ' Get the key
        Dim rk As RegistryKey = Registry.LocalMachine.OpenSubKey(RegRoot, True)
        If rk Is Nothing Then
            ' Creates the key on a first save so the writes below have a target.
            rk = Registry.LocalMachine.CreateSubKey(RegRoot)
        End If
        rk.SetValue("LC", Me.LCClassList.Text)
        rk.SetValue("MS", Me.MS.Value)
        rk.SetValue("SC", Me.SC.Value)
        rk.SetValue("MD", Me.MD.Value)
        rk.SetValue("RemoveLayers", Me.RemoveLayerFlag.Checked)
        rk.Close()
    End Sub

End Class
