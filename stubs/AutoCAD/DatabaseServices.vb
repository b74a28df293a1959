' Stand-in of the CAD host's drawing database API (Autodesk.AutoCAD.DatabaseServices): only the
' members that the plug-in calls. A drawing holds a block table with the model space and a layer
' table; a transaction disposed without Commit takes out again what was added in it.
Imports Autodesk.AutoCAD.Geometry

Namespace Autodesk.AutoCAD.DatabaseServices

    Public Enum OpenMode
        ForRead
        ForWrite
    End Enum

    Public Structure ObjectId
        Friend ReadOnly Target As DBObject

        Public Shared ReadOnly Null As ObjectId

        Friend Sub New(target As DBObject)
            Me.Target = target
        End Sub

        Public ReadOnly Property IsValid As Boolean
            Get
                Return Target IsNot Nothing
            End Get
        End Property
    End Structure

    Public Class ObjectIdCollection
        Inherits List(Of ObjectId)

        Public Sub New(ids() As ObjectId)
            MyBase.New(ids)
        End Sub
    End Class

    Public MustInherit Class DBObject
        ''' <summary>The table or block that holds this object; Nothing until it is added to one.</summary>
        Friend Owner As List(Of DBObject)

        Public ReadOnly Property ObjectId As ObjectId
            Get
                Return If(Owner Is Nothing, ObjectId.Null, New ObjectId(Me))
            End Get
        End Property

        ''' <summary>Takes the object out of the table or block that holds it.</summary>
        Public Sub [Erase]()
            ' The object is removed from the list at once, whereas AutoCAD only flags it as erased
            ' and keeps its id.
            Owner.Remove(Me)
        End Sub

        Friend Shared Function AddTo(owner As List(Of DBObject), item As DBObject) As ObjectId
            owner.Add(item)
            item.Owner = owner
            Return item.ObjectId
        End Function
    End Class

    Public MustInherit Class SymbolTableRecord
        Inherits DBObject

        Public Property Name As String
    End Class

    ''' <summary>A table of named records, found by name regardless of case, as the host does.</summary>
    Public MustInherit Class SymbolTable
        Inherits DBObject
        Implements IEnumerable(Of ObjectId)

        Private ReadOnly Records As New List(Of DBObject)

        Default Public ReadOnly Property Item(name As String) As ObjectId
            Get
                Return Records.Cast(Of SymbolTableRecord).First(Function(r) String.Equals(r.Name, name, StringComparison.OrdinalIgnoreCase)).ObjectId
            End Get
        End Property

        Public Function Has(name As String) As Boolean
            Return Records.Cast(Of SymbolTableRecord).Any(Function(r) String.Equals(r.Name, name, StringComparison.OrdinalIgnoreCase))
        End Function

        ''' <summary>
        ''' The name is not checked here, so a duplicate is added, while AutoCAD refuses a duplicate
        ''' record name with an exception.
        ''' </summary>
        Public Function Add(record As SymbolTableRecord) As ObjectId
            Return AddTo(Records, record)
        End Function

        Public Function GetEnumerator() As IEnumerator(Of ObjectId) Implements IEnumerable(Of ObjectId).GetEnumerator
            Return Records.Select(Function(r) r.ObjectId).ToList().GetEnumerator()
        End Function

        Private Function GetEnumeratorUntyped() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    Public Class BlockTable
        Inherits SymbolTable
    End Class

    Public Class LayerTable
        Inherits SymbolTable
    End Class

    Public Class LayerTableRecord
        Inherits SymbolTableRecord
    End Class

    Public Class BlockTableRecord
        Inherits SymbolTableRecord
        Implements IEnumerable(Of ObjectId)

        Public Const ModelSpace As String = "*Model_Space"

        Private ReadOnly Entities As New List(Of DBObject)

        Public Function AppendEntity(entity As Entity) As ObjectId
            Return AddTo(Entities, entity)
        End Function

        Public Function GetEnumerator() As IEnumerator(Of ObjectId) Implements IEnumerable(Of ObjectId).GetEnumerator
            Return Entities.Select(Function(e) e.ObjectId).ToList().GetEnumerator()
        End Function

        Private Function GetEnumeratorUntyped() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    Public Class Database
        Public ReadOnly Property TransactionManager As New TransactionManager
        Public ReadOnly Property BlockTableId As ObjectId
        Public ReadOnly Property LayerTableId As ObjectId
        ''' <summary>The current layer.</summary>
        Public Property Clayer As ObjectId

        Public Sub New()
            Dim blocks As New BlockTable
            blocks.Add(New BlockTableRecord With {.Name = BlockTableRecord.ModelSpace})
            Dim layers As New LayerTable
            Clayer = layers.Add(New LayerTableRecord With {.Name = "0"})
            BlockTableId = New ObjectId(blocks)
            LayerTableId = New ObjectId(layers)
        End Sub
    End Class

    Public Class TransactionManager
        Public Function StartTransaction() As Transaction
            Return New Transaction
        End Function
    End Class

    Public Class Transaction
        Implements IDisposable

        Private ReadOnly Added As New List(Of DBObject)
        Private Committed As Boolean

        ''' <summary>
        ''' The mode is ignored, so an object asked for ForRead can be changed here, while AutoCAD
        ''' throws when an object opened for read is modified.
        ''' </summary>
        Public Function GetObject(id As ObjectId, mode As OpenMode) As DBObject
            Return id.Target
        End Function

        Public Sub AddNewlyCreatedDBObject(obj As DBObject, add As Boolean)
            If add Then Added.Add(obj)
        End Sub

        Public Sub Commit()
            Committed = True
        End Sub

        ''' <summary>Without Commit, what was added in this transaction is taken out again.</summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Only objects passed to AddNewlyCreatedDBObject are taken out, and changes to objects
            ' already there stay, whereas AutoCAD's abort undoes every change made in the
            ' transaction.
            If Not Committed Then
                For Each obj In Added
                    obj.Owner.Remove(obj)
                Next
            End If
            Added.Clear()
        End Sub
    End Class

    Public MustInherit Class Entity
        Inherits DBObject

        Public Property LayerId As ObjectId

        Public ReadOnly Property Layer As String
            Get
                Return If(LayerId.IsValid, CType(LayerId.Target, LayerTableRecord).Name, "0")
            End Get
        End Property
    End Class

    Public Class Line
        Inherits Entity

        Private ReadOnly StartPoint, EndPoint As Point3d

        Public Sub New(startPoint As Point3d, endPoint As Point3d)
            Me.StartPoint = startPoint
            Me.EndPoint = endPoint
        End Sub

        Public ReadOnly Property Length As Double
            Get
                Return StartPoint.DistanceTo(EndPoint)
            End Get
        End Property

        ''' <summary>The direction in the XY plane from the X axis, 0 to 2π.</summary>
        Public ReadOnly Property Angle As Double
            Get
                Dim a = Math.Atan2(EndPoint.Y - StartPoint.Y, EndPoint.X - StartPoint.X)
                Return If(a < 0, a + 2 * Math.PI, a)
            End Get
        End Property

        ''' <summary>The closest point on the line, or on the line extended both ways when extend is True.</summary>
        Public Function GetClosestPointTo(point As Point3d, extend As Boolean) As Point3d
            Dim d = StartPoint.GetVectorTo(EndPoint)
            Dim p = StartPoint.GetVectorTo(point)
            Dim t = (p.X * d.X + p.Y * d.Y + p.Z * d.Z) / (d.X ^ 2 + d.Y ^ 2 + d.Z ^ 2)
            If Not extend Then t = Math.Max(0, Math.Min(1, t))
            Return New Point3d(StartPoint.X + t * d.X, StartPoint.Y + t * d.Y, StartPoint.Z + t * d.Z)
        End Function
    End Class

    Public Class Polyline
        Inherits Entity

        Private ReadOnly Vertices As New List(Of Point2d)
        Private ReadOnly Bulges As New List(Of Double)

        Public Property Closed As Boolean

        Public ReadOnly Property NumberOfVertices As Integer
            Get
                Return Vertices.Count
            End Get
        End Property

        ''' <summary>
        ''' Both widths are dropped here, while AutoCAD keeps a start and end width for each vertex.
        ''' </summary>
        Public Sub AddVertexAt(index As Integer, point As Point2d, bulge As Double, startWidth As Double, endWidth As Double)
            Vertices.Insert(index, point)
            Bulges.Insert(index, bulge)
        End Sub

        Public Function GetPoint2dAt(index As Integer) As Point2d
            Return Vertices(index)
        End Function

        Public Function GetBulgeAt(index As Integer) As Double
            Return Bulges(index)
        End Function

        ''' <summary>Moves the vertices; rotations and displacements keep the bulges.</summary>
        Public Sub TransformBy(transform As Matrix3d)
            ' Bulges stay as they are even under a mirroring matrix, whereas AutoCAD negates them.
            For i = 0 To Vertices.Count - 1
                Dim moved = New Point3d(Vertices(i).X, Vertices(i).Y, 0).TransformBy(transform)
                Vertices(i) = New Point2d(moved.X, moved.Y)
            Next
        End Sub
    End Class

    Public Enum HatchLoopTypes
        External = 1
    End Enum

    Public Enum HatchPatternType
        PreDefined = 1
    End Enum

    Public Class Hatch
        Inherits Entity

        Public Property Associative As Boolean
        Public Property PatternScale As Double
        Public Property PatternAngle As Double
        Public ReadOnly Property PatternName As String
        ''' <summary>The boundary loops, each a copy of the polyline that it was built from.</summary>
        Friend ReadOnly Loops As New List(Of Polyline)

        ''' <summary>
        ''' Each id must be a polyline here, while AutoCAD also takes lines, arcs and circles, and
        ''' the loop is a copy that keeps no link to its source whatever Associative says.
        ''' </summary>
        Public Sub AppendLoop(loopType As HatchLoopTypes, ids As ObjectIdCollection)
            For Each id In ids
                Dim source = CType(id.Target, Polyline)
                Dim boundary As New Polyline With {.Closed = source.Closed}
                For i = 0 To source.NumberOfVertices - 1
                    boundary.AddVertexAt(i, source.GetPoint2dAt(i), source.GetBulgeAt(i), 0, 0)
                Next
                Loops.Add(boundary)
            Next
        End Sub

        Public Sub SetHatchPattern(patternType As HatchPatternType, patternName As String)
            _PatternName = patternName
        End Sub

        ''' <summary>Computing the hatch lines is the host's renderer's work: nothing is computed here.</summary>
        Public Sub EvaluateHatch(underEstimateNumberOfLines As Boolean)
        End Sub
    End Class

End Namespace
