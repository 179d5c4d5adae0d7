' Stand-in for the host, AutoCAD Civil 3D: alignments with their profiles, and corridors with their
' feature lines, holding what the drawing file gave them.
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry

Namespace Autodesk.Civil.DatabaseServices

    Public Class Alignment
        Inherits DBObject

        Public ReadOnly Property Name As String
        Public ReadOnly Property Entities As New List(Of AlignmentEntity)
        Friend ReadOnly Profiles As New List(Of Profile)

        Friend Sub New(name As String)
            Me.Name = name
        End Sub

        Public Function GetProfileIds() As ObjectIdCollection
            Dim ids As New ObjectIdCollection
            ids.AddRange(Profiles.Select(Function(p) p.ObjectId))
            Return ids
        End Function
    End Class

    Public Class AlignmentEntity
        Friend ReadOnly SubEntities As New List(Of AlignmentSubEntity)

        Public ReadOnly Property SubEntityCount As Integer
            Get
                Return SubEntities.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(index As Integer) As AlignmentSubEntity
            Get
                Return SubEntities(index)
            End Get
        End Property
    End Class

    Public Enum AlignmentSubEntityType
        Line
        Arc
        Spiral
    End Enum

    Public Class AlignmentSubEntity
        Public ReadOnly Property SubEntityType As AlignmentSubEntityType
        Public ReadOnly Property StartStation As Double
        Public ReadOnly Property EndStation As Double
        Public ReadOnly Property StartPoint As Point2d
        Public ReadOnly Property EndPoint As Point2d

        Friend Sub New(type As AlignmentSubEntityType, startStation As Double, endStation As Double, startPoint As Point2d, endPoint As Point2d)
            SubEntityType = type
            Me.StartStation = startStation
            Me.EndStation = endStation
            Me.StartPoint = startPoint
            Me.EndPoint = endPoint
        End Sub
    End Class

    Public Class AlignmentSubEntityLine
        Inherits AlignmentSubEntity

        Friend Sub New(startStation As Double, endStation As Double, startPoint As Point2d, endPoint As Point2d)
            MyBase.New(AlignmentSubEntityType.Line, startStation, endStation, startPoint, endPoint)
        End Sub
    End Class

    Public Class AlignmentSubEntityArc
        Inherits AlignmentSubEntity

        Public ReadOnly Property Radius As Double
        Public ReadOnly Property Clockwise As Boolean

        Friend Sub New(startStation As Double, endStation As Double, startPoint As Point2d, endPoint As Point2d, radius As Double, clockwise As Boolean)
            MyBase.New(AlignmentSubEntityType.Arc, startStation, endStation, startPoint, endPoint)
            Me.Radius = radius
            Me.Clockwise = clockwise
        End Sub
    End Class

    Public Class AlignmentSubEntitySpiral
        Inherits AlignmentSubEntity

        Public ReadOnly Property RadiusIn As Double
        Public ReadOnly Property Length As Double

        Friend Sub New(startStation As Double, endStation As Double, startPoint As Point2d, endPoint As Point2d, radiusIn As Double, length As Double)
            MyBase.New(AlignmentSubEntityType.Spiral, startStation, endStation, startPoint, endPoint)
            Me.RadiusIn = radiusIn
            Me.Length = length
        End Sub
    End Class

    Public Class Profile
        Inherits DBObject

        Public ReadOnly Property Name As String
        Public ReadOnly Property Entities As New ProfileEntityCollection

        Friend Sub New(name As String)
            Me.Name = name
        End Sub

        Public ReadOnly Property EndingStation As Double
            Get
                Return Entities.Max(Function(e) e.EndSta)
            End Get
        End Property

        ''' <summary>The elevation on the entity whose station range holds the station.</summary>
        Public Function ElevationAt(station As Double) As Double
            For Each e In Entities
                If e.StartSta <= station AndAlso station <= e.EndSta Then Return e.Elevation(station)
            Next
            Throw New ArgumentOutOfRangeException(NameOf(station), "The station is outside the profile.")
        End Function
    End Class

    Public Class ProfileEntityCollection
        Inherits List(Of ProfileEntity)
    End Class

    Public Enum ProfileEntityType
        Tangent
        Circular
        ParabolaSymmetric
        ParabolaAsymmetric
    End Enum

    Public MustInherit Class ProfileEntity
        Public ReadOnly Property EntityType As ProfileEntityType
        ''' <summary>
        ''' Start and end stations are Friend fields here, so only some subclasses show a start or
        ''' grades; in Civil 3D the ProfileEntity base exposes StartStation, EndStation,
        ''' StartElevation, EndElevation, GradeIn and GradeOut on every entity.
        ''' </summary>
        Friend ReadOnly StartSta, EndSta As Double
        Friend ReadOnly Elevation As Func(Of Double, Double)

        Friend Sub New(type As ProfileEntityType, startSta As Double, endSta As Double, elevation As Func(Of Double, Double))
            EntityType = type
            Me.StartSta = startSta
            Me.EndSta = endSta
            Me.Elevation = elevation
        End Sub

        ''' <summary>A vertical parabola from sta1 at elev1 whose grade turns from gradeIn to gradeOut over length.</summary>
        Friend Shared Function Parabola(sta1 As Double, elev1 As Double, length As Double, gradeIn As Double, gradeOut As Double) As Func(Of Double, Double)
            Return Function(s) elev1 + gradeIn * (s - sta1) + (gradeOut - gradeIn) * (s - sta1) ^ 2 / (2 * length)
        End Function
    End Class

    Public Class ProfileTangent
        Inherits ProfileEntity

        Public ReadOnly Property StartStation As Double
        Public ReadOnly Property StartElevation As Double

        Friend Sub New(sta1 As Double, elev1 As Double, sta2 As Double, elev2 As Double)
            MyBase.New(ProfileEntityType.Tangent, sta1, sta2, Function(s) elev1 + (elev2 - elev1) * (s - sta1) / (sta2 - sta1))
            StartStation = sta1
            StartElevation = elev1
        End Sub
    End Class

    ''' <summary>
    ''' A circular vertical curve of the given radius, tangent to the grade in at PVIStation - Length / 2.
    ''' </summary>
    Public Class ProfileCircular
        Inherits ProfileEntity

        Public ReadOnly Property PVIStation As Double
        Public ReadOnly Property PVIElevation As Double
        Public ReadOnly Property Length As Double
        Public ReadOnly Property Radius As Double
        Public ReadOnly Property GradeIn As Double
        Public ReadOnly Property GradeOut As Double

        Friend Sub New(pviSta As Double, pviElev As Double, length As Double, radius As Double, gradeIn As Double, gradeOut As Double)
            MyBase.New(ProfileEntityType.Circular, pviSta - length / 2, pviSta + length / 2, Circle(pviSta - length / 2, pviElev - gradeIn * length / 2, radius, gradeIn, gradeOut))
            PVIStation = pviSta
            PVIElevation = pviElev
            Me.Length = length
            Me.Radius = radius
            Me.GradeIn = gradeIn
            Me.GradeOut = gradeOut
        End Sub

        ' The centre lies on the normal to the grade in, above the curve for a sag, below it for a crest.
        Private Shared Function Circle(sta1 As Double, elev1 As Double, radius As Double, gradeIn As Double, gradeOut As Double) As Func(Of Double, Double)
            Dim side = Math.Sign(gradeOut - gradeIn), angle = Math.Atan(gradeIn)
            Dim centreSta = sta1 - side * radius * Math.Sin(angle), centreElev = elev1 + side * radius * Math.Cos(angle)
            Return Function(s) centreElev - side * Math.Sqrt(radius ^ 2 - (s - centreSta) ^ 2)
        End Function
    End Class

    Public Class ProfileParabolaSymmetric
        Inherits ProfileEntity

        Public ReadOnly Property StartStation As Double
        Public ReadOnly Property StartElevation As Double
        Public ReadOnly Property Length As Double
        Public ReadOnly Property GradeChange As Double

        Friend Sub New(sta1 As Double, elev1 As Double, length As Double, gradeIn As Double, gradeOut As Double)
            MyBase.New(ProfileEntityType.ParabolaSymmetric, sta1, sta1 + length, Parabola(sta1, elev1, length, gradeIn, gradeOut))
            StartStation = sta1
            StartElevation = elev1
            Me.Length = length
            GradeChange = gradeOut - gradeIn
        End Sub
    End Class

    Public Class ProfileParabolaAsymmetric
        Inherits ProfileEntity

        Public ReadOnly Property StartStation As Double
        Public ReadOnly Property StartElevation As Double
        Public ReadOnly Property Length As Double
        Public ReadOnly Property GradeChange As Double

        Friend Sub New(sta1 As Double, elev1 As Double, length As Double, gradeIn As Double, gradeOut As Double)
            ' Elevations come from the same single parabola as ProfileParabolaSymmetric, so the
            ' two halves of unequal length that make a Civil 3D asymmetric parabola are not
            ' modelled, and no half lengths are exposed.
            MyBase.New(ProfileEntityType.ParabolaAsymmetric, sta1, sta1 + length, Parabola(sta1, elev1, length, gradeIn, gradeOut))
            StartStation = sta1
            StartElevation = elev1
            Me.Length = length
            GradeChange = gradeOut - gradeIn
        End Sub
    End Class

    Public Class Corridor
        Inherits DBObject

        Public ReadOnly Property Name As String
        Public ReadOnly Property Baselines As New List(Of Baseline)

        Friend Sub New(name As String)
            Me.Name = name
        End Sub
    End Class

    Public Class CorridorCollection
        Inherits List(Of ObjectId)
    End Class

    Public Class Baseline
        Public ReadOnly Property MainBaselineFeatureLines As New BaselineFeatureLines
    End Class

    Public Class BaselineFeatureLines
        Public ReadOnly Property FeatureLineCollectionMap As New FeatureLineCollectionMap
    End Class

    Public Class FeatureLineCollectionMap
        Inherits List(Of FeatureLineCollection)
    End Class

    Public Class FeatureLineCollection
        Inherits List(Of CorridorFeatureLine)
    End Class

    Public Class CorridorFeatureLine
        Public ReadOnly Property CodeName As String
        Public ReadOnly Property FeatureLinePoints As New FeatureLinePointCollection

        Friend Sub New(codeName As String)
            Me.CodeName = codeName
        End Sub
    End Class

    Public Class FeatureLinePointCollection
        Inherits List(Of FeatureLinePoint)
    End Class

    Public Class FeatureLinePoint
        Public ReadOnly Property XYZ As Point3d
        Public ReadOnly Property IsBreak As Boolean

        Friend Sub New(xyz As Point3d, isBreak As Boolean)
            Me.XYZ = xyz
            Me.IsBreak = isBreak
        End Sub
    End Class

End Namespace
