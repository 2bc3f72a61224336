Imports ESRI.ArcGIS.SystemUI

''' <summary>
''' A class that defines the custom menu with the ArgosTools commands.
''' </summary>
Public Class ArgosToolsMenu

    Implements IMenuDef

    Private Const MENUCAPTION As String = "ARGOS-Tools"

    ''' <summary>
    ''' A method that gets called to register the menu
    ''' </summary>
    ''' <param name="regKey">Registry Key</param>
    ''' <remarks></remarks>
    <System.Runtime.InteropServices.ComRegisterFunctionAttribute()> _
    Public Shared Sub Reg(ByVal regKey As String)
        ' Registering under the ArcMap menu-commands category lets the application offer this
        ' class as a menu. Unreg must remove the same category.
        ESRI.ArcGIS.Utility.CATIDs.MxToolMenuCommands.Register(regKey)
    End Sub

    ''' <summary>
    ''' A method that gets called to unregister the menu
    ''' </summary>
    ''' <param name="regKey">Registry Key</param>
    ''' <remarks></remarks>
    <System.Runtime.InteropServices.ComUnregisterFunctionAttribute()> _
    Public Shared Sub Unreg(ByVal regKey As String)
        ESRI.ArcGIS.Utility.CATIDs.MxToolMenuCommands.Unregister(regKey)
    End Sub

    Public ReadOnly Property Caption() As String Implements IMenuDef.Caption
        Get
            Return MENUCAPTION
        End Get
    End Property

    ''' <summary>
    ''' Returns the item at the given position of the menu
    ''' </summary>
    ''' <param name="pos">The position</param>
    ''' <param name="itemDef">The ItemDef (commands, toolbars, menus,...)that resides in this menu</param>
    ''' <remarks></remarks>
    Public Sub GetItemInfo(ByVal pos As Integer, ByVal itemDef As IItemDef) Implements IMenuDef.GetItemInfo

        ' Positions 0 to 10 each map to one command ID, and other positions leave itemDef
        ' unchanged. Group = True starts a new group, so a separator is drawn above that item.
        Select Case pos
            Case 0
                ' The IDs are the namespace and class name of each command, so renaming a command
                ' class without changing its ID here drops it from the menu.
                itemDef.ID = "ArgosTools.ArgosToolsImportFile"
                itemDef.Group = False
            Case 1
                itemDef.ID = "ArgosTools.ArgosToolsCalculateDSA"
                itemDef.Group = True
            Case 2
                itemDef.ID = "ArgosTools.ArgosToolsForceAC"
                itemDef.Group = False
            Case 3
                itemDef.ID = "ArgosTools.ArgosToolsLCFilter"
                itemDef.Group = False
            Case 4
                itemDef.ID = "ArgosTools.ArgosToolsSpeedFilter"
                itemDef.Group = False
            Case 5
                itemDef.ID = "ArgosTools.ArgosToolsDASFilter"
                itemDef.Group = False
            Case 6
                itemDef.ID = "ArgosTools.ArgosToolsLCStats"
                itemDef.Group = True
            Case 7
                itemDef.ID = "ArgosTools.ArgosToolsDayDistanceStats"
                itemDef.Group = False
            Case 8
                itemDef.ID = "ArgosTools.ArgosToolsBuildTrack"
                itemDef.Group = True
            Case 9
                itemDef.ID = "ArgosTools.ArgosToolsPreferences"
                itemDef.Group = False
            Case 10 'keep separate
                itemDef.ID = "ArgosTools.ArgosToolsAbout"
                itemDef.Group = False
        End Select
    End Sub

    ''' <summary>
    ''' Returns the number of items in the menu
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property ItemCount() As Integer Implements IMenuDef.ItemCount
        Get
            ' This must equal the number of Case branches in GetItemInfo, because the framework
            ' asks for positions 0 to ItemCount - 1. Adding a command means changing both.
            Return 11
        End Get
    End Property

    ''' <summary>
    ''' Returns the name of the menu
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property Name() As String Implements IMenuDef.Name
        Get
            Return "ArgosToolsMenu"
        End Get
    End Property
End Class
