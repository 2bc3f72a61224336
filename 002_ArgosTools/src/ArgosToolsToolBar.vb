Imports ESRI.ArcGIS.SystemUI

''' <summary>
''' A class that defines the ArgosToolsToolBar toolbar that holds the ArgosTools menu.
''' </summary>
Public Class ArgosToolsToolBar

    Implements IToolBarDef

    ''' <summary>
    ''' A method that gets called to register the toolbar
    ''' </summary>
    ''' <param name="regKey">Registry Key</param>
    ''' <remarks></remarks>
    <System.Runtime.InteropServices.ComRegisterFunctionAttribute()> _
    Public Shared Sub Reg(ByVal regKey As String)
        ' Registering under the command-bars category is what makes this toolbar appear in the
        ' application's toolbar list.
        ESRI.ArcGIS.Utility.CATIDs.MxCommandBars.Register(regKey)
    End Sub

    ''' <summary>
    ''' A method that gets called to unregister the toolbar
    ''' </summary>
    ''' <param name="regKey">Registry Key</param>
    ''' <remarks></remarks>
    <System.Runtime.InteropServices.ComUnregisterFunctionAttribute()> _
    Public Shared Sub Unreg(ByVal regKey As String)
        ESRI.ArcGIS.Utility.CATIDs.MxCommandBars.Unregister(regKey)
    End Sub

    ''' <summary>
    ''' Returns the caption of the toolbar
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property Caption() As String Implements IToolBarDef.Caption
        Get
            Return "Argos Tools"
        End Get
    End Property

    ''' <summary>
    ''' Returns the item at the given position of the toolbar
    ''' </summary>
    ''' <param name="pos">The position</param>
    ''' <param name="itemDef">The ItemDef (commands, toolbars, menus, tools,...)that resides in this toolbar</param>
    ''' <remarks></remarks>
    Public Sub GetItemInfo(ByVal pos As Integer, ByVal itemDef As IItemDef) Implements IToolBarDef.GetItemInfo
        ' Only position 0 is filled, and it places the whole ArgosTools menu on the toolbar. The
        ' ID must match the menu class's namespace and class name.
        Select Case pos
            Case 0
                itemDef.ID = "ArgosTools.ArgosToolsMenu"
                itemDef.Group = False
        End Select
    End Sub

    ''' <summary>
    ''' Returns the number of items in the toolbar
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property ItemCount() As Integer Implements IToolBarDef.ItemCount
        Get
            ' This must match the number of positions handled in GetItemInfo.
            Return 1
        End Get
    End Property

    ''' <summary>
    ''' Returns the name of the toolbar
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property Name() As String Implements IToolBarDef.Name
        Get
            Return "ArgosToolsToolBar"
        End Get
    End Property
End Class
