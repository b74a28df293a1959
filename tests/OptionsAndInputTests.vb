Imports Autodesk.AutoCAD.DatabaseServices
Imports Xunit

Public Class OptionsAndInputTests

    <Fact>
    Public Sub OptionsChooseOutlineFillLayersScaleAndRotation()
        ' DrawOutline off: the hatch stays, its outline is erased.
        Dim NoOutline As New Drawing
        ' The axis here lies along X, so the hatch angle of π/2 comes only from
        ' HatchRotationDegree = 90.
        NoOutline.Run(New LicensedDaemmung With {.InsulationTypeName = "Dichtband", .DrawOutline = False, .HatchScale = 2, .HatchRotationDegree = 90}, "0,0", "10,0", "4,3")
        Dim Fill As Hatch = Assert.Single(NoOutline.Entities)
        ' HatchScale goes straight into PatternScale.
        Assert.Equal(2, Fill.PatternScale)
        Assert.Equal(Math.PI / 2, Fill.PatternAngle, 6)

        ' DrawHatch off: the outline alone; an empty layer name leaves it on layer 0.
        Dim NoFill As New Drawing
        NoFill.Run(New LicensedDaemmung With {.DrawHatch = False, .LayerNameBorder = ""}, "0,0", "10,0", "4,3")
        ' An empty border layer name puts the outline on "0" and creates no extra layer.
        Assert.Equal("0", Assert.Single(NoFill.Entities).Layer)
        Assert.Equal({"0"}, NoFill.LayerNames)

        ' Named layers are made once, however often they are used; scale 2 halves the teeth.
        Dim Layers As New Drawing
        Dim Hart As New LicensedDaemmung With {.LayerNameBorder = "RAND", .LayerNameHatch = "FUELLUNG", .HatchScale = 2}
        Layers.Run(Hart, "0,0", "10,0", "4,3")
        Layers.Run(Hart, "0,5", "10,5", "4,8")
        ' Layers are listed in the order they were created, border before hatch, and the second
        ' run adds none.
        Assert.Equal({"0", "RAND", "FUELLUNG"}, Layers.LayerNames)
        Dim Items = Layers.Entities
        Assert.Equal({"RAND", "FUELLUNG", "RAND", "FUELLUNG"}, Items.Select(Function(Item) Item.Layer))
        ' 11 = 5 teeth × 2 + 1: scale 2 doubles the tooth length to 2 units on the 10-long axis.
        Assert.Equal(11, CType(Items(1), Polyline).NumberOfVertices)
    End Sub

    <Theory>
    <InlineData("", "")>
    <InlineData("0,0|", "")>
    <InlineData("0,0|10,0|", "")>
    <InlineData("3,3|3,3|5,5", "Point 1 and 2 are on the same position which results in a length of 0, which is invalid.")>
    <InlineData("0,0|10,0|20,0", "Point 3 lays exact on line between point 1 and 2 which results in a width of 0, which is invalid.")>
    Public Sub InputErrorsKeepNothing(Answers As String, Message As String)
        Dim Dwg As New Drawing
        ' Split keeps empty pieces, so "" gives one empty answer and "0,0|" gives "0,0" followed
        ' by an empty answer. For rows with an empty Message, Contains always holds, so only the
        ' empty drawing and layer list are checked.
        Drawing.InLanguage("en-US", Sub() Dwg.Run(New LicensedDaemmung, Answers.Split("|"c)))
        Assert.Contains(Message, Dwg.Output)
        Assert.Empty(Dwg.Entities)
        ' Each failure leaves no entity and no created layer.
        Assert.Equal({"0"}, Dwg.LayerNames)
    End Sub

End Class
