Imports ESRI.ArcGIS.Utility
Imports ESRI.ArcGIS.Utility.CATIDs
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.esriSystem
Imports System.Runtime.InteropServices

''' <summary>
''' A class that acts as an extension to the ArcGIS application framework.
''' </summary>
Public Class ArgosToolsExt
    Implements IExtension, IExtensionConfig
    ''' <summary>
    ''' This is Nothing until Startup runs.
    ''' </summary>
    Private m_pApp As IApplication
    ''' <summary>
    ''' Only the State setter changes this, so it holds the enum default until the framework assigns
    ''' a state.
    ''' </summary>
    Private m_extState As esriExtensionState

    ''' <summary>
    ''' Required by Extensions
    ''' </summary>
    ''' <param name="regKey"></param>
    ''' <remarks></remarks>
    <ComRegisterFunction()> _
    Public Shared Sub Reg(ByVal regKey As String)
        ' Registering under the extension category makes the application load this class and pass
        ' itself to Startup.
        MxExtension.Register(regKey)
    End Sub


    ''' <summary>
    ''' Required by Extensions
    ''' </summary>
    ''' <param name="regKey"></param>
    ''' <remarks></remarks>
    <ComUnregisterFunction()> _
    Public Shared Sub Unreg(ByVal regKey As String)
        MxExtension.Unregister(regKey)
    End Sub

    '''<summary>Return the name of the extension</summary>
    Public ReadOnly Property Name() As String Implements ESRI.ArcGIS.esriSystem.IExtension.Name
        Get
            Return "ArgosTools"
        End Get
    End Property

    '''<summary>Called when the extension is shut down. The application belongs to its host, so
    '''only the reference to it is let go.</summary>
    Public Sub Shutdown() Implements ESRI.ArcGIS.esriSystem.IExtension.Shutdown
        m_pApp = Nothing
    End Sub

    '''<summary>Called when the extension is started.  The Application object is passed to the
    '''method.</summary>
    Public Sub Startup(ByRef initializationData As Object) Implements ESRI.ArcGIS.esriSystem.IExtension.Startup
        ' The framework passes the application object here. The cast throws if anything else is
        ' passed.
        m_pApp = CType(initializationData, IApplication)

    End Sub

    ''' <summary>
    ''' Returns the description for the Extension
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property Description() As String Implements IExtensionConfig.Description
        Get
            ' Implementing IExtensionConfig lists the extension in the Extensions dialog, which
            ' shows ProductName and this text.
            Return "ARGOS-Tools 1.0" & ControlChars.NewLine & _
            "Copyright ©2005 DrasaTec. All Rights Reserved" & ControlChars.NewLine & ControlChars.NewLine & _
            "The extension is used to import data and perform basic analyses," & ControlChars.NewLine & _
            "filtering and reporting of ARGOS satellite data of animal locations." & ControlChars.NewLine & ControlChars.NewLine & _
            "Support URL: http://argos-support.example/programs/argos/"
        End Get
    End Property

    ''' <summary>
    ''' Returns the product name for the Extension
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property ProductName() As String Implements IExtensionConfig.ProductName
        Get
            Return "ARGOS-Tools"
        End Get
    End Property

    ''' <summary>
    ''' Returns the state of the Extension
    ''' </summary>
    ''' <remarks></remarks>
    Public Property State() As esriExtensionState Implements IExtensionConfig.State
        Get
            Return m_extState
        End Get
        Set(ByVal value As esriExtensionState)
            ' The framework sets this when the user turns the extension on or off in the
            ' Extensions dialog.
            m_extState = value
        End Set
    End Property

End Class
