Imports Autodesk.AutoCAD.DatabaseServices
Imports Xunit

''' <summary>
''' The insulation types drawn on the axis (0,0) to (10,0), 3 wide, unless a test says otherwise.
''' </summary>
Public Class InsulationTypeTests

    ''' <summary>
    ''' A polyline bulge is the tangent of a quarter of the arc's included angle, so this is the
    ''' bulge of a quarter circle; Arc06 and JointArc are used only as given values for comparison
    ''' with the bulges that are drawn.
    ''' </summary>
    Private Shared ReadOnly Loop45 As Double = Math.Tan(Math.PI / 8)
    Private Shared ReadOnly Arc06 As Double = Math.Tan(0.5404195)
    Private Shared ReadOnly JointArc As Double = Math.Tan(0.237)

    ''' <summary>
    ''' Runs the licensed module with the type that is chosen, and asserts that Run succeeded. With
    ''' no answers it uses axis start (0,0), axis end (10,0) and a third point (4,3), whose distance
    ''' of 3 from the axis sets the width.
    ''' </summary>
    Private Shared Function Draw(TypeName As String, ParamArray Answers() As String) As Drawing
        Dim Dwg As New Drawing
        Assert.True(Dwg.Run(New LicensedDaemmung With {.InsulationTypeName = TypeName}, If(Answers.Length = 0, {"0,0", "10,0", "4,3"}, Answers)))
        Return Dwg
    End Function

    <Fact>
    Public Sub WeichDrawsOutlineAndLoops()
        Dim Items = Draw("Weich").Entities
        Assert.Equal(2, Items.Count)
        ' Entity 0 is the outline and entity 1 is the loop polyline.
        Dim Loops As Polyline = Items(1)
        ' 61 = 10 loops × 6 vertices + the end point, so each loop covers 1 unit of the 10-long
        ' axis.
        Assert.Equal(61, Loops.NumberOfVertices)
        Assert.False(Loops.Closed)
        ' One loop: valley, crest, hanging crest, top, second bow, back to the crest.
        For i = 0 To 5
            ' Vertices 6 to 11 are the second loop. The sign of each bulge gives the direction the
            ' arc turns, so the crest and the hanging crest bend opposite ways.
            Assert.Equal({Loop45, 0, -Loop45, -Loop45, 0, Loop45}(i), Loops.GetBulgeAt(6 + i), 6)
        Next
        ' Vertex 9 is the top of the second loop: half a loop past x = 1 and on the far edge at y
        ' = 3.
        Assert.Equal(1.5, Loops.GetPoint2dAt(9).X, 6)
        Assert.Equal(3, Loops.GetPoint2dAt(9).Y, 6)
        ' The last vertex comes back to the axis end.
        Assert.Equal(10, Loops.GetPoint2dAt(60).X, 6)
        ' Width 10 on length 1 still gets one loop.
        Assert.Equal(7, CType(Draw("Weich", "0,0", "1,0", "0,10").Entities(1), Polyline).NumberOfVertices)
    End Sub

    <Fact>
    Public Sub SteinwolleTooNarrowForItsLoopsKeepsNothing()
        Dim Dwg As New Drawing
        ' Width 1 with scale 3 gives loops as wide as the insulation.
        Drawing.InLanguage("en-US", Sub() Dwg.Run(New LicensedDaemmung With {.InsulationTypeName = "Steinwolle", .HatchScale = 3}, "0,0", "10,0", "0,1"))
        ' The check runs before any layer is made, so the drawing still has only layer "0".
        Assert.Contains("Width too small to draw arcs, not valid.", Dwg.Output)
        Assert.Empty(Dwg.Entities)
        Assert.Equal({"0"}, Dwg.LayerNames)
    End Sub

    <Fact>
    Public Sub DichtbandDrawsBulgedOutlineTurnedToTheAxisAndAnsi37Hatch()
        ' Axis from (5,5) upwards: the outline, built along X, is turned by 90° and moved to (5,5).
        Dim Items = Draw("Dichtband", "5,5", "5,15", "2,8").Entities
        Assert.Equal(2, Items.Count)
        Dim Outline As Polyline = Items(0)
        ' Each triple is x, y, bulge. The axis is 10 long, but the straight sides run only from
        ' 5.9 to 14.1, and the two short edges are arcs with bulge Arc06.
        Drawing.AssertVertices(Outline, 5, 5.9, 0, 5, 14.1, Arc06, 2, 14.1, 0, 2, 5.9, Arc06)
        Assert.True(Outline.Closed)
        Dim Fill As Hatch = Items(1)
        Assert.Equal("ANSI37", Fill.PatternName)
        Assert.True(Fill.Associative)
        ' The pattern angle follows the axis direction, turned 90°, because HatchRotationDegree is
        ' left at its default.
        Assert.Equal(Math.PI / 2, Fill.PatternAngle, 6)
        Assert.Equal(1, Fill.PatternScale)
        Assert.Equal("DÄMMUNG", Fill.Layer)
    End Sub

    <Fact>
    Public Sub AnschlussfugeDrawsOutlineThroughThirdPointAndDotsHatch()
        Dim Items = Draw("Anschlussfuge").Entities
        Assert.Equal(2, Items.Count)
        ' The third point (4,3) becomes the last vertex. The closing edge from it back to (0,0) is
        ' an arc with bulge -JointArc.
        Drawing.AssertVertices(Items(0), 0, 0, 0, 10, 0, 0, 10, 3, 0, 4, 3, -JointArc)
        Assert.Equal("DOTS", CType(Items(1), Hatch).PatternName)
    End Sub

    <Fact>
    Public Sub AnschlussfugeUndDichtbandShareAnArcEdge()
        Dim Items = Draw("Anschlussfuge + Dichtband").Entities
        Assert.Equal(4, Items.Count)
        ' The joint ends at x = 7 and is closed there by an arc going up with bulge -Arc06.
        Drawing.AssertVertices(Items(0), 0, 0, 0, 7, 0, -Arc06, 7, 3, 0, 4, 3, -JointArc)
        ' The sealing band fills x = 7 to 9.1. It runs its shared edge from (7,3) down to (7,0)
        ' with bulge +Arc06, which is the same arc as the joint's taken in reverse, so the sign
        ' flips.
        Drawing.AssertVertices(Items(1), 7, 0, 0, 9.1, 0, Arc06, 9.1, 3, 0, 7, 3, Arc06)
        Assert.True(CType(Items(1), Polyline).Closed)
        ' Both outlines come first and the two hatches follow, in the same order as the outlines.
        Assert.Equal("DOTS", CType(Items(2), Hatch).PatternName)
        Assert.Equal("ANSI37", CType(Items(3), Hatch).PatternName)
    End Sub

    <Fact>
    Public Sub DistanzklotzDrawsOutlineAndDiagonals()
        Dim Items = Draw("Distanzklotz").Entities
        Assert.Equal(3, Items.Count)
        ' The diagonals join opposite corners of the 10 × 3 rectangle, after outline entity 0.
        Drawing.AssertVertices(Items(1), 0, 0, 0, 10, 3, 0)
        Drawing.AssertVertices(Items(2), 10, 0, 0, 0, 3, 0)
        ' With no layer option set, every entity goes on the default layer "DÄMMUNG".
        Assert.All(Items, Sub(Item) Assert.Equal("DÄMMUNG", Item.Layer))
    End Sub

End Class
