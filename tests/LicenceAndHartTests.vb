Imports Autodesk.AutoCAD.DatabaseServices
Imports TORTERIO.CBox
Imports Xunit

Public Class LicenceAndHartTests

    <Fact>
    Public Sub UnlicensedModuleRefusesAndDrawsNothing()
        Dim English As New Drawing, German As New Drawing
        ' The plain module class is used here, unlike the LicensedDaemmung used in the other
        ' tests. Run returns False in both cultures, and the refusal message is localized.
        Drawing.InLanguage("en-US", Sub() Assert.False(English.Run(New AcScriptObjects_USERSPECRENNER_Daemmung, "0,0", "10,0", "4,3")))
        Drawing.InLanguage("de-DE", Sub() Assert.False(German.Run(New AcScriptObjects_USERSPECRENNER_Daemmung, "0,0", "10,0", "4,3")))
        Assert.Contains("Module not activated (Cbox_UserSpec_DaemmungGARVETRA/TORTERIOCBox).", English.Output)
        Assert.Contains("Modul nicht aktiviert (Cbox_UserSpec_DaemmungGARVETRA/TORTERIOCBox).", German.Output)
        Assert.Empty(English.Entities)
        Assert.Empty(German.Entities)
    End Sub

    <Fact>
    Public Sub HartDrawsOutlineAndZigzagTurnedToTheAxis()
        Dim Dwg As New Drawing
        ' Axis from (5,5) upwards, 10 long; width 3 to the left of it.
        Assert.True(Dwg.Run(New LicensedDaemmung, "5,5", "5,15", "2,8"))
        Dim Items = Dwg.Entities
        Assert.Equal(2, Items.Count)
        Dim Outline As Polyline = Items(0), Zigzag As Polyline = Items(1)
        ' The width of 3 lies to the left of an axis that points upward, so the far edge is at x =
        ' 2.
        Drawing.AssertVertices(Outline, 5, 5, 0, 5, 15, 0, 2, 15, 0, 2, 5, 0)
        Assert.True(Outline.Closed)
        ' 21 = 10 teeth × 2 + 1, so each tooth spans 1 unit of axis.
        Assert.Equal(21, Zigzag.NumberOfVertices)
        Assert.False(Zigzag.Closed)
        ' Vertex 1 is the first tip: on the far edge and half a tooth along, at y = 5 + 0.5.
        Assert.Equal(2, Zigzag.GetPoint2dAt(1).X, 6)
        Assert.Equal(5.5, Zigzag.GetPoint2dAt(1).Y, 6)
        Assert.Equal(5, Zigzag.GetPoint2dAt(20).X, 6)
        Assert.Equal(15, Zigzag.GetPoint2dAt(20).Y, 6)
        Assert.All(Items, Sub(Item) Assert.Equal("DÄMMUNG", Item.Layer))
        ' Width 10 on length 1 still gets one tooth.
        Dim Wide As New Drawing
        Assert.True(Wide.Run(New LicensedDaemmung, "0,0", "1,0", "0,10"))
        ' A single tooth: from the axis start, up to the full width at the midpoint, and back to
        ' the axis end.
        Drawing.AssertVertices(Wide.Entities(1), 0, 0, 0, 0.5, 10, 0, 1, 0, 0)
    End Sub

End Class
