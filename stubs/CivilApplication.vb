' Stand-in for the host, AutoCAD Civil 3D: the open drawing as Civil 3D gives it.
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.Civil.DatabaseServices

Namespace Autodesk.Civil.ApplicationServices

    Public Class CivilApplication
        Public Shared ReadOnly Property ActiveDocument As CivilDocument
            Get
                Return New CivilDocument(HostApplicationServices.WorkingDatabase)
            End Get
        End Property
    End Class

    Public Class CivilDocument
        Implements IDisposable

        Private ReadOnly db As Database

        Friend Sub New(db As Database)
            Me.db = db
        End Sub

        Public Function GetAlignmentIds() As ObjectIdCollection
            Dim ids As New ObjectIdCollection
            ids.AddRange(db.Alignments.Select(Function(a) a.ObjectId))
            Return ids
        End Function

        Public ReadOnly Property CorridorCollection As CorridorCollection
            Get
                Return db.Corridors
            End Get
        End Property

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

End Namespace
