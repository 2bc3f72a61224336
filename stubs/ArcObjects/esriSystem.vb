' Stand-in for ArcObjects (ESRI.ArcGIS.esriSystem): the members ArgosLib and ArgosTools use.
Namespace ESRI.ArcGIS.esriSystem

    Public Interface ISet
        Sub Add(ByVal unk As Object)
        ReadOnly Property Count() As Integer
        Sub Reset()
        Function [Next]() As Object
    End Interface

    ''' <summary>An ordered set of objects; Next returns Nothing once every item was handed out.</summary>
    Public Class [Set]
        Implements ISet
        Friend ReadOnly Items As New List(Of Object)
        Private m_pos As Integer

        Public Sub Add(ByVal unk As Object) Implements ISet.Add
            If Not Items.Contains(unk) Then Items.Add(unk)
        End Sub

        Public ReadOnly Property Count() As Integer Implements ISet.Count
            Get
                Return Items.Count
            End Get
        End Property

        Public Sub Reset() Implements ISet.Reset
            m_pos = 0
        End Sub

        Public Function [Next]() As Object Implements ISet.Next
            If m_pos >= Items.Count Then Return Nothing
            m_pos += 1
            Return Items(m_pos - 1)
        End Function
    End Class

    Public Class SetClass
        Inherits [Set]
    End Class

    Public Interface IName
        Function Open() As Object
    End Interface

    Public Enum esriExtensionState
        esriESEnabled = 0
        esriESDisabled = 1
        esriESUnavailable = 2
    End Enum

    Public Interface IExtension
        ReadOnly Property Name() As String
        Sub Startup(ByRef initializationData As Object)
        Sub Shutdown()
    End Interface

    Public Interface IExtensionConfig
        ReadOnly Property ProductName() As String
        ReadOnly Property Description() As String
        Property State() As esriExtensionState
    End Interface

    ''' <summary>
    ''' This ITrackCancel has no members, while in ArcObjects it carries members such as Cancel and
    ''' Continue.
    ''' </summary>
    Public Interface ITrackCancel
    End Interface

    Public Class CancelTracker
        Implements ITrackCancel
    End Class

End Namespace
