' Stand-in for ArcObjects (ESRI.ArcGIS.Geometry): points, polylines, lines, angle construction and
' spatial references, with the members ArgosLib uses.
Namespace ESRI.ArcGIS.Geometry

    Public Enum esriGeometryType
        esriGeometryNull = 0
        esriGeometryPoint = 1
        esriGeometryPolyline = 3
    End Enum

    Public Enum esriSRGeoCSType
        esriSRGeoCS_WGS1984 = 4326
    End Enum

    Public Interface IGeometry
    End Interface

    Public Interface IPoint
        Inherits IGeometry
        Property X() As Double
        Property Y() As Double
        Property M() As Double
        Sub PutCoords(ByVal X As Double, ByVal Y As Double)
    End Interface

    ''' <summary>A geometry that a row can keep a copy of.</summary>
    Public MustInherit Class Geometry
        Implements IGeometry
        Friend MustOverride Function Copy() As Geometry
    End Class

    Public Class Point
        Inherits Geometry
        Implements IPoint
        Public Property X As Double Implements IPoint.X
        Public Property Y As Double Implements IPoint.Y
        Public Property M As Double Implements IPoint.M

        Public Sub PutCoords(ByVal X As Double, ByVal Y As Double) Implements IPoint.PutCoords
            Me.X = X
            Me.Y = Y
        End Sub

        Friend Overrides Function Copy() As Geometry
            Return MemberwiseClone()
        End Function
    End Class

    Public Class PointClass
        Inherits Point
    End Class

    Public Interface IPolyline
        Inherits IGeometry
    End Interface

    Public Interface IPointCollection
        Sub AddPoint(ByVal inPoint As IPoint, Optional ByRef before As Object = Nothing, Optional ByRef after As Object = Nothing)
        ReadOnly Property PointCount() As Integer
        ReadOnly Property Point(ByVal i As Integer) As IPoint
    End Interface

    Public Interface IMAware
        Property MAware() As Boolean
    End Interface

    ''' <summary>A path through copies of the points added to it.</summary>
    Public Class Polyline
        Inherits Geometry
        Implements IPolyline, IPointCollection, IMAware
        Private m_points As New List(Of IPoint)

        Public Sub AddPoint(ByVal inPoint As IPoint, Optional ByRef before As Object = Nothing, Optional ByRef after As Object = Nothing) Implements IPointCollection.AddPoint
            Dim pt As IPoint = CType(inPoint, Point).Copy()
            If before IsNot Nothing Then
                m_points.Insert(CInt(before), pt)
            ElseIf after IsNot Nothing Then
                m_points.Insert(CInt(after) + 1, pt)
            Else
                m_points.Add(pt)
            End If
        End Sub

        Public ReadOnly Property PointCount() As Integer Implements IPointCollection.PointCount
            Get
                Return m_points.Count
            End Get
        End Property

        Public ReadOnly Property Point(ByVal i As Integer) As IPoint Implements IPointCollection.Point
            Get
                Return m_points(i)
            End Get
        End Property

        Public Property MAware As Boolean Implements IMAware.MAware

        Friend Overrides Function Copy() As Geometry
            Dim c As Polyline = MemberwiseClone()
            c.m_points = m_points.ConvertAll(Function(p) CType(CType(p, Point).Copy(), IPoint))
            Return c
        End Function
    End Class

    Public Interface ILine
        Sub PutCoords(ByVal from As IPoint, ByVal [to] As IPoint)
        ReadOnly Property FromPoint() As IPoint
        ReadOnly Property ToPoint() As IPoint
    End Interface

    Public Class Line
        Implements ILine
        Private m_from, m_to As IPoint

        Public Sub PutCoords(ByVal from As IPoint, ByVal [to] As IPoint) Implements ILine.PutCoords
            m_from = from
            m_to = [to]
        End Sub

        Public ReadOnly Property FromPoint() As IPoint Implements ILine.FromPoint
            Get
                Return m_from
            End Get
        End Property

        Public ReadOnly Property ToPoint() As IPoint Implements ILine.ToPoint
            Get
                Return m_to
            End Get
        End Property
    End Class

    Public Interface IConstructAngle
        Function ConstructLine(ByVal inLine As ILine) As Double
        Function ConstructThreePoint(ByVal from As IPoint, ByVal through As IPoint, ByVal [to] As IPoint) As Double
    End Interface

    ''' <summary>Angles in radians, between -Pi and Pi.</summary>
    Public Class GeometryEnvironment
        Implements IConstructAngle

        ''' <summary>The angle of the line from the positive x axis.</summary>
        Public Function ConstructLine(ByVal inLine As ILine) As Double Implements IConstructAngle.ConstructLine
            Return Math.Atan2(inLine.ToPoint.Y - inLine.FromPoint.Y, inLine.ToPoint.X - inLine.FromPoint.X)
        End Function

        ''' <summary>The angle at through, from the ray towards from to the ray towards to.</summary>
        Public Function ConstructThreePoint(ByVal from As IPoint, ByVal through As IPoint, ByVal [to] As IPoint) As Double Implements IConstructAngle.ConstructThreePoint
            Dim a As Double = Math.Atan2([to].Y - through.Y, [to].X - through.X) - Math.Atan2(from.Y - through.Y, from.X - through.X)
            If a > Math.PI Then a -= 2 * Math.PI
            If a <= -Math.PI Then a += 2 * Math.PI
            Return a
        End Function
    End Class

    Public Interface ISpatialReference
        Sub SetDomain(ByVal XMin As Double, ByVal XMax As Double, ByVal YMin As Double, ByVal YMax As Double)
        Sub GetDomain(ByRef XMin As Double, ByRef XMax As Double, ByRef YMin As Double, ByRef YMax As Double)
        ReadOnly Property HasXYPrecision() As Boolean
    End Interface

    ''' <summary>A coordinate system with an XY domain; it has XY precision once a domain is set.</summary>
    Public Class UnknownCoordinateSystem
        Implements ISpatialReference
        Private m_domain As Double()

        Public Sub SetDomain(ByVal XMin As Double, ByVal XMax As Double, ByVal YMin As Double, ByVal YMax As Double) Implements ISpatialReference.SetDomain
            m_domain = New Double() {XMin, XMax, YMin, YMax}
        End Sub

        Public Sub GetDomain(ByRef XMin As Double, ByRef XMax As Double, ByRef YMin As Double, ByRef YMax As Double) Implements ISpatialReference.GetDomain
            XMin = m_domain(0)
            XMax = m_domain(1)
            YMin = m_domain(2)
            YMax = m_domain(3)
        End Sub

        Public ReadOnly Property HasXYPrecision() As Boolean Implements ISpatialReference.HasXYPrecision
            Get
                Return m_domain IsNot Nothing
            End Get
        End Property
    End Class

    Public Class GeographicCoordinateSystem
        Inherits UnknownCoordinateSystem
        Public Property FactoryCode As Integer
    End Class

    Public Interface ISpatialReferenceFactory
        Function CreateGeographicCoordinateSystem(ByVal gcsType As Integer) As ISpatialReference
    End Interface

    Public Class SpatialReferenceEnvironment
        Implements ISpatialReferenceFactory

        Public Function CreateGeographicCoordinateSystem(ByVal gcsType As Integer) As ISpatialReference Implements ISpatialReferenceFactory.CreateGeographicCoordinateSystem
            ' Only the code is stored, and no domain is set, so HasXYPrecision stays False until
            ' SetDomain is called. ArcObjects builds a full geographic coordinate system for the
            ' code, with its datum, prime meridian and angular unit.
            Return New GeographicCoordinateSystem With {.FactoryCode = gcsType}
        End Function
    End Class

End Namespace
