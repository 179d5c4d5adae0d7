' Stand-in for the host, AutoCAD Civil 3D: the drawing's database, its objects and their ids.
' Disposing any of them leaves the open drawing as it was.
Namespace Autodesk.AutoCAD.DatabaseServices

    Public Enum OpenMode
        ''' <summary>
        ''' Only ForRead here; AutoCAD's OpenMode also has ForWrite and ForNotify.
        ''' </summary>
        ForRead = 0
    End Enum

    Public Class DBObject
        Implements IDisposable

        Private Shared lastHandle As Long = &H1F
        Friend ReadOnly Handle As Long = Threading.Interlocked.Increment(lastHandle)

        Friend ReadOnly Property ObjectId As ObjectId
            Get
                Return New ObjectId(Me)
            End Get
        End Property

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Structure ObjectId
        Private ReadOnly target As DBObject

        Friend Sub New(target As DBObject)
            Me.target = target
        End Sub

        Public Function GetObject(mode As OpenMode) As DBObject
            ' Hands back the object whatever the mode and with no transaction open; AutoCAD's
            ' ObjectId.GetObject needs a top transaction and throws without one.
            Return target
        End Function

        Public Overrides Function ToString() As String
            Return "(" & target.Handle & ")"
        End Function
    End Structure

    Public Class ObjectIdCollection
        Inherits List(Of ObjectId)
        Implements IDisposable

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class ResultBuffer
    End Class

    Public Class HostApplicationServices
        Private Shared opened As Database

        Public Shared Property WorkingDatabase As Database
            Get
                Return opened
            End Get
            Friend Set(value As Database)
                opened = value
            End Set
        End Property
    End Class

    Public Class Database
        Friend ReadOnly Alignments As New List(Of Civil.DatabaseServices.Alignment)
        Friend ReadOnly Corridors As New Civil.DatabaseServices.CorridorCollection

        Public ReadOnly Property TransactionManager As New TransactionManager
    End Class

    Public Class TransactionManager
        Public Function StartTransaction() As Transaction
            Return New Transaction
        End Function
    End Class

    Public Class Transaction
        Implements IDisposable

        Public Function GetObject(id As ObjectId, mode As OpenMode) As DBObject
            Return id.GetObject(mode)
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

End Namespace
