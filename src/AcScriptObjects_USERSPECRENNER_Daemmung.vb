' Draws an insulation symbol in model space from three points the user picks: points 1 and 2 set
' the main axis and the length, and point 3 sets the width at right angles to that axis.
' executeFunction asks for the points and derives a rectangle from them. It then builds a boundary
' polyline whose shape depends on the selected insulation type, and adds a fill for that type: a
' zigzag or wave polyline, a predefined-pattern hatch made through createHatch, or two crossing
' diagonals. If outlines are switched off, it erases the boundary again at the end. All entities
' go through one transaction, which is committed only when every step succeeded. The property grid
' edits the settings, and the nested InsulationTypeConverter maps between the stored type keys and
' the labels for the current language.
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.EditorInput
Imports System.ComponentModel
Imports System.Math
Imports System.Xml.Serialization
Imports Autodesk.AutoCAD.Colors

''' <summary>
''' Insulation graphic representation
''' </summary>
<Serializable> Public Class AcScriptObjects_USERSPECRENNER_Daemmung
    Inherits CBoxBase

    'true= work in 2D only, false means 3D
    Const doWorkIn2D As Boolean = True
    ''' <summary>
    ''' Holds a key from InsulationTypeConverter.pInsulationTypesToUse, not a display text. The
    ''' default must be one of those keys.
    ''' </summary>
    Private pInsulationTypeName As String = "Hart"
    ''' <summary>
    ''' Default layer for every fill entity (zigzag or wave polylines, hatches, diagonals); the
    ''' LayerNameHatch setter trims input and keeps the old value when the name contains disallowed
    ''' characters.
    ''' </summary>
    Private pLayerNameHatch As String = "DÄMMUNG"
    ''' <summary>
    ''' Layer for the boundary polylines; it starts equal to the hatch layer, so both kinds of
    ''' entity share one layer until either name is changed.
    ''' </summary>
    Private pLayerNameBorder As String = "DÄMMUNG"
    Private pHatchPattern As String = ""
    ''' <summary>
    ''' Multiplies the tooth and wave spacing for types 0 to 2 and is the pattern scale in
    ''' createHatch; the HatchScale setter keeps it above zero, because a zero scale makes the
    ''' spacing zero and BreiteElementeParallel / distance infinite.
    ''' </summary>
    Private pHatchScale As Double = 1
    Private pHatchRotationDegree As Double = 0 ' degree in UI and converted to rad in hatch creation
    ''' <summary>
    ''' When False, the whole fill stage is skipped, but the boundary polyline is still drawn.
    ''' </summary>
    Private pDrawHatch As Boolean = True
    ''' <summary>
    ''' When False, the boundary is still created, because createHatch needs it as its loop, and it
    ''' is erased only after the fill stage.
    ''' </summary>
    Private pDrawOutline As Boolean = True

    ''' <summary>
    ''' Adds nothing beyond the base constructor; the field initializers above supply the defaults.
    ''' </summary>
    Public Sub New()
        MyBase.New()

    End Sub

    Public Overrides ReadOnly Property AcScriptItemName As String
        Get
            ' Language choice used throughout: a short language code starting with DE (in any
            ' case) gives German, and every other code gives English.
            If CBoxBase.LanguageCodeShort.ToUpper.StartsWith("DE") Then
                Return "Dämmungsdarstellung generieren"
            Else
                Return "Insultation graphic representation generate"
            End If
        End Get
    End Property

    Public Overrides ReadOnly Property AcScriptItemDescription As String
        Get
            If CBoxBase.LanguageCodeShort.ToUpper.StartsWith("DE") Then
                ' Puts the group name and a line break in front of the title.
                Return AcScriptItemGroupName & ": " & vbNewLine & "Dämmungsdarstellung generieren"
            Else
                Return AcScriptItemGroupName & ": " & vbNewLine & "Insultation graphic representation generate."
            End If
        End Get
    End Property


    Public Overrides ReadOnly Property AcScriptItemGroupName As String
        Get
            ' The group name table is indexed by the integer form of the current language code.
            Return CBoxToolsCAD.CBoxConstants.CBoxGroupName_USERSPEC(CBoxBase.LanguageCodeAsInt)
        End Get
    End Property

    Public Overrides ReadOnly Property AcScriptItemEnabled As Boolean
        Get
            ' Returns True unconditionally; activation is checked separately in executeFunction.
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Default version which might be overwritten by derived class
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides ReadOnly Property AcScriptItemName_DISPLAY As String
        Get
            If CBoxBase.LanguageCodeShort.ToUpper.StartsWith("DE") Then
                Return "Dämmungsdarstellung generieren"
            Else
                Return "Insultation graphic representation generate"
            End If
        End Get
    End Property

    Public Overrides Function AcScriptItemDescriptionsLong() As String
        Dim strRet As String = ""
        If CBoxBase.LanguageCodeShort.ToUpper.StartsWith("DE") Then
            ' The long description is the same text as the short title, plus a period.
            strRet = "Dämmungsdarstellung generieren."
        Else
            strRet = "Insultation graphic representation generate."
        End If

        Return strRet

    End Function

    Public Overrides ReadOnly Property ModuleLimitedToCompanies As String
        Get
            Return "GARVETRA,TORTERIO_*"
        End Get
    End Property

    Public Overrides ReadOnly Property DateFunctionIntroduction As String
        Get
            Return "2018-10-22"
        End Get
    End Property

    Public Overrides ReadOnly Property DateFunctionLastUpdate As String
        Get
            Return "2018-10-22"
        End Get
    End Property

    Public Overrides ReadOnly Property TORTERIORegAppName As String = "Cbox_UserSpec_DaemmungGARVETRA"
    Public Overrides ReadOnly Property TORTERIORegAppID As String = "5940"

    ''' <summary>
    ''' for future usage in further versions
    ''' </summary>
    ''' <remarks>NOT USED yet, for future purposes</remarks>
    Public Overrides Function initAssembly(Path As String) As Boolean
        ' Returns True for any argument; Path is never read.
        Dim ret As Boolean = False
        Try
            ret = True
        Catch ex As System.Exception
        End Try
        Return ret
    End Function

    ''' <summary>
    ''' Returns False only when the module is not activated or an exception is caught; a cancelled
    ''' prompt or rejected input still returns True, but nothing is committed.
    ''' </summary>
    Public Overrides Function executeFunction(ByVal AcadDoc As Document) As Boolean

        Dim SetBackToCallerClass As Boolean = True

        ' Used only for Convert2d in types 4 and 5; every picked point already has Z = 0, so only
        ' X and Y matter.
        Dim PlanUp As New Plane

        'check if module is activated 
        If (Me.IsActivated(System.Reflection.Assembly.GetExecutingAssembly) = True) Then

            'open transaction
            Dim AcTrReg As Transaction = Nothing
            ' The document lock is released in Finally, after the transaction has been disposed.
            Dim PlLck As DocumentLock = Nothing

            ' The document is locked before the transaction starts, and Finally releases them in
            ' reverse order.
            Try
                'Lock document
                PlLck = AcadDoc.LockDocument
                AcTrReg = AcadDoc.Database.TransactionManager.StartTransaction

                'get current space
                Dim ModSp As BlockTableRecord = Nothing
                'is set to false when selection fails, e.g. when you press ESC
                Dim ContinueProcessing As Boolean = True

                ' Numbers the prompts, so the messages read "Definition Punkt1: ", "Definition
                ' Punkt2: " and "Definition Punkt3: ".
                Dim CounterDefPoints As Integer = 0

                Dim propString As String = "Definition Punkt"
                If CBoxBase.LanguageCodeShort.ToUpper.StartsWith("DE") Then
                    propString = "Definition Punkt"
                Else
                    propString = "Definition Punkt"
                End If

                Dim pPO As New PromptPointOptions(propString)
                Dim Point3Col As New Point3dCollection

                ' First prompt, with no base point and no rubber band.
                If ContinueProcessing = True Then
                    CounterDefPoints += 1
                    pPO.Message = propString & CounterDefPoints.ToString & ": "
                    pPO.UseBasePoint = False
                    pPO.UseDashedLine = False

                    Dim Point2Prompt As PromptPointResult = AcadDoc.Editor.GetPoint(pPO)
                    ' ESC or any status other than OK clears ContinueProcessing, and every later
                    ' stage checks that flag before doing anything.
                    If Point2Prompt Is Nothing OrElse Point2Prompt.Status <> PromptStatus.OK Then
                        ContinueProcessing = False
                    Else
                        ' Z is forced to 0 so that every later length, projection and corner is
                        ' measured in the XY plane.
                        Point3Col.Add(New Point3d(Point2Prompt.Value.X, Point2Prompt.Value.Y, 0))
                    End If
                End If


                If ContinueProcessing = True Then
                    CounterDefPoints += 1
                    pPO.Message = propString & CounterDefPoints.ToString & ": "
                    ' A dashed rubber band from point 1 helps the user aim point 2 along the main
                    ' axis.
                    pPO.BasePoint = Point3Col(0)
                    pPO.UseBasePoint = True
                    pPO.UseDashedLine = True

                    Dim Point2Prompt As PromptPointResult = AcadDoc.Editor.GetPoint(pPO)
                    If Point2Prompt Is Nothing OrElse Point2Prompt.Status <> PromptStatus.OK Then
                        ContinueProcessing = False
                    Else
                        Point3Col.Add(New Point3d(Point2Prompt.Value.X, Point2Prompt.Value.Y, 0))
                    End If
                End If

                If ContinueProcessing = True Then
                    CounterDefPoints += 1
                    pPO.Message = propString & CounterDefPoints.ToString & ": "
                    ' BasePoint is still point 1 here, but UseBasePoint is False, so no rubber
                    ' band is shown for point 3.
                    pPO.BasePoint = Point3Col(0)
                    pPO.UseBasePoint = False
                    pPO.UseDashedLine = False

                    Dim Point2Prompt As PromptPointResult = AcadDoc.Editor.GetPoint(pPO)
                    If Point2Prompt Is Nothing OrElse Point2Prompt.Status <> PromptStatus.OK Then
                        ContinueProcessing = False
                    Else
                        Point3Col.Add(New Point3d(Point2Prompt.Value.X, Point2Prompt.Value.Y, 0))
                    End If
                End If

                ' Rectangle corners in the order P1, P2, P2 + offset, P1 + offset; the shape and
                ' fill code below read them by index, so this order must be kept.
                Dim Point3FourCol As New Point3dCollection

                ' Width, measured at right angles to the axis from point 3.
                Dim BreiteElementeNichtparallel As Double = 0
                ' Length, the distance from point 1 to point 2.
                Dim BreiteElementeParallel As Double = 0
                ' Direction of the axis from point 1 to point 2, in radians; it rotates the
                ' locally built shapes and is the base angle for the hatches.
                Dim AngleMainAxis As Double = 0
                If ContinueProcessing = True Then
                    ' Check direction/length of line
                    Dim lineMainAxis As New Line(Point3Col(0), Point3Col(1))
                    BreiteElementeParallel = lineMainAxis.Length
                    ' Only exactly coincident points are rejected; a tiny but nonzero length
                    ' passes this check.
                    If BreiteElementeParallel <= 0 Then


                        If CBoxBase.LanguageCodeShort.ToUpper.StartsWith("DE") Then
                            TORTERIOTools.TORTERIOMessaging.MessageAdd2("Punkt 1 und 2 an gleicher Stelle, ergibt Länge = 0, nicht zulässig.", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.Fehler, False, Nothing)
                        Else
                            TORTERIOTools.TORTERIOMessaging.MessageAdd2("Point 1 and 2 are on the same position which results in a length of 0, which is invalid.", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.Fehler, False, Nothing)
                        End If

                        ContinueProcessing = False
                    Else
                        ' Passing True extends the line, so point 3 is projected onto the infinite
                        ' axis and may lie beyond either end: P1 (0,0), P2 (10,0) and P3 (15,2)
                        ' give a projection of (15,0) and a width of 2.
                        Dim pt3proj As Point3d = lineMainAxis.GetClosestPointTo(Point3Col(2), True)

                        ' Width is the perpendicular distance from point 3 to the axis; only an
                        ' exact zero is rejected.
                        BreiteElementeNichtparallel = pt3proj.DistanceTo(Point3Col(2))
                        If BreiteElementeNichtparallel <= 0 Then

                            If CBoxBase.LanguageCodeShort.ToUpper.StartsWith("DE") Then
                                TORTERIOTools.TORTERIOMessaging.MessageAdd2("Punkt 3 genau auf Verbindung zwischen Punkt 1 und 2, ergibt Breite = 0, nicht zulässig.", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.Fehler, False, Nothing)
                            Else
                                TORTERIOTools.TORTERIOMessaging.MessageAdd2("Point 3 lays exact on line between point 1 and 2 which results in a width of 0, which is invalid.", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.Fehler, False, Nothing)
                            End If

                            ContinueProcessing = False
                        Else
                            ' The offset P3 minus its projection is at right angles to the axis
                            ' and is added to P2 and P1; for P1 (0,0), P2 (10,0) and P3 (4,3) the
                            ' offset is (0,3), giving corners (10,3) and (0,3).
                            Dim pt3opp As New Point3d(Point3Col(1).X + (Point3Col(2).X - pt3proj.X), Point3Col(1).Y + (Point3Col(2).Y - pt3proj.Y), Point3Col(1).Z + (Point3Col(2).Z - pt3proj.Z))
                            Dim pt4opp As New Point3d(Point3Col(0).X + (Point3Col(2).X - pt3proj.X), Point3Col(0).Y + (Point3Col(2).Y - pt3proj.Y), Point3Col(0).Z + (Point3Col(2).Z - pt3proj.Z))
                            Point3FourCol.Add(Point3Col(0))
                            Point3FourCol.Add(Point3Col(1))
                            Point3FourCol.Add(pt3opp)
                            Point3FourCol.Add(pt4opp)
                        End If

                        ' Line.Angle is measured counterclockwise from the X axis in the XY plane;
                        ' for P1 (0,0) and P2 (0,10) it is π/2.
                        AngleMainAxis = lineMainAxis.Angle
                    End If

                End If

                'flächen
                Dim pBorderPolylineHochkant As Polyline = Nothing
                Dim pBorderPolylineParallel As Polyline = Nothing

                ' Boundary stage. Each shape is either built directly from the world corners or
                ' built in a local frame and then rotated and moved onto P1.
                If ContinueProcessing = True Then
                    pBorderPolylineHochkant = New Polyline


                    'create layer for additional plugin parts
                    If ModSp Is Nothing Then
                        ' Model space is opened for write once, inside this transaction, and then
                        ' reused by the fill stage.
                        ModSp = TORTERIOAcadConn.TORTERIOAcTools.getModelSpace(AcTrReg, AcadDoc.Database, OpenMode.ForWrite)
                    End If
                    ' The layer is assigned to an entity only if the returned id is valid;
                    ' otherwise the entity's layer is left as it is.
                    Dim newLayerBorderPolyline As ObjectId = CBoxToolsCAD.createLayer(AcTrReg, AcadDoc.Database, pLayerNameBorder, False)

                    ' InsulationTypeName holds a key from pInsulationTypesToUse, which equals
                    ' pInsulationTypesToShowDE entry for entry, so keys match here through the DE
                    ' labels. Changing a DE label without its key stops that type matching here
                    ' and in the hatch Select below. Types 0, 1, 2 and 6 use the plain four-corner
                    ' rectangle. A value matching no case adds no vertices.
                    Select Case pInsulationTypeName
                        Case InsulationTypeConverter.pInsulationTypesToShowDE(0), InsulationTypeConverter.pInsulationTypesToShowEN(0), InsulationTypeConverter.pInsulationTypesToShowDE(1), InsulationTypeConverter.pInsulationTypesToShowEN(1), InsulationTypeConverter.pInsulationTypesToShowDE(2), InsulationTypeConverter.pInsulationTypesToShowEN(2), InsulationTypeConverter.pInsulationTypesToShowDE(6), InsulationTypeConverter.pInsulationTypesToShowEN(6)
                            ' The corners are appended in stored order with zero bulges, so the
                            ' closed polyline is exactly the rectangle.
                            For Each pt3Cur As Point3d In Point3FourCol
                                pBorderPolylineHochkant.AddVertexAt(pBorderPolylineHochkant.NumberOfVertices, New Point2d(pt3Cur.X, pt3Cur.Y), 0, 0, 0)
                            Next
                        Case InsulationTypeConverter.pInsulationTypesToShowDE(3), InsulationTypeConverter.pInsulationTypesToShowEN(3)

                            ' angleDraw is used as a vertex bulge, which turns the segment leaving
                            ' that vertex into an arc; a positive bulge arcs counterclockwise and
                            ' a negative one clockwise.
                            Dim angleDraw As Double = Tan(0.5404195)
                            ' Both ends are pulled in by 0.3 of the width; a width of 3 gives an
                            ' inset of 0.9.
                            Dim offsetLenth As Double = BreiteElementeNichtparallel * 0.3

                            ' Local frame: x runs from 0 to the length along the axis and y from 0
                            ' to the width; length 10 and width 3 give (0.9,0), (9.1,0), (9.1,3)
                            ' and (0.9,3).
                            pBorderPolylineHochkant.AddVertexAt(0, New Point2d(0 + offsetLenth, 0), 0, 0, 0)
                            ' The bulges on vertices 1 and 3 make both short ends arcs; the end
                            ' from vertex 3 back to vertex 0 gets its arc only because Closed is
                            ' set below.
                            pBorderPolylineHochkant.AddVertexAt(1, New Point2d(BreiteElementeParallel - offsetLenth, 0), angleDraw, 0, 0)
                            pBorderPolylineHochkant.AddVertexAt(2, New Point2d(BreiteElementeParallel - offsetLenth, BreiteElementeNichtparallel), 0, 0, 0)
                            pBorderPolylineHochkant.AddVertexAt(3, New Point2d(0 + offsetLenth, BreiteElementeNichtparallel), angleDraw, 0, 0)

                            ' Rotating about the origin must come before the move to P1; in the
                            ' opposite order, the shape would swing around the world origin
                            ' instead of around P1.
                            pBorderPolylineHochkant.TransformBy(Matrix3d.Rotation(AngleMainAxis, New Vector3d(0, 0, 1), Point3d.Origin))
                            pBorderPolylineHochkant.TransformBy(Matrix3d.Displacement(Point3d.Origin.GetVectorTo(Point3FourCol(0))))


                        Case InsulationTypeConverter.pInsulationTypesToShowDE(4), InsulationTypeConverter.pInsulationTypesToShowEN(4)

                            Dim angleDraw As Double = Tan(0.237)

                            ' Uses corners 0 to 2 and then point 3 itself rather than corner 3;
                            ' for P3 (4,3) this gives (0,0), (10,0), (10,3), (4,3), with a
                            ' clockwise arc from (4,3) back to (0,0).
                            pBorderPolylineHochkant.AddVertexAt(0, Point3FourCol(0).Convert2d(PlanUp), 0, 0, 0)
                            pBorderPolylineHochkant.AddVertexAt(1, Point3FourCol(1).Convert2d(PlanUp), 0, 0, 0)
                            pBorderPolylineHochkant.AddVertexAt(2, Point3FourCol(2).Convert2d(PlanUp), 0, 0, 0)
                            pBorderPolylineHochkant.AddVertexAt(3, New Point2d(Point3Col(2).X, Point3Col(2).Y), -angleDraw, 0, 0)


                        Case InsulationTypeConverter.pInsulationTypesToShowDE(5), InsulationTypeConverter.pInsulationTypesToShowEN(5)

                            ' Type 5 splits the rectangle in two. P3 lies on the far edge, p13 is
                            ' halfway between P3 and corner 2, and p15 is p13 moved back onto the
                            ' axis; for P1 (0,0), P2 (10,0) and P3 (4,3), p13 is (7,3) and p15 is
                            ' (7,0).
                            Dim p11 As Point2d = Point3FourCol(0).Convert2d(PlanUp)
                            Dim p12 As Point2d = Point3Col(2).Convert2d(PlanUp)
                            Dim p13 As Point2d = New Point2d((p12.X + Point3FourCol(2).X) / 2, (p12.Y + Point3FourCol(2).Y) / 2)
                            Dim p15 As Point2d = New Point2d(p13.X + Point3FourCol(1).X - Point3FourCol(2).X, p13.Y + Point3FourCol(1).Y - Point3FourCol(2).Y)

                            Dim angleDraw As Double = Tan(0.237)
                            Dim angleDraw45 As Double = Tan(0.5404195)
                            Dim p21 As Point2d = Point3FourCol(1).Convert2d(PlanUp)
                            Dim p22 As Point2d = Point3FourCol(2).Convert2d(PlanUp)

                            ' Same inset as in type 3: 0.3 of the width.
                            Dim offsetLenth As Double = BreiteElementeNichtparallel * 0.3
                            ' p21 and p22 start at corners 1 and 2 and are passed to PolarPoint2D
                            ' with the reversed axis angle and the inset distance.
                            p21 = CBoxToolsCAD.PolarPoint2D(p21, AngleMainAxis - (Math.PI), offsetLenth)
                            p22 = CBoxToolsCAD.PolarPoint2D(p22, AngleMainAxis - (Math.PI), offsetLenth)

                            ' First part: P1, p15, p13 and P3, with arcs on the segments p15 to
                            ' p13 and P3 back to P1.
                            pBorderPolylineHochkant.AddVertexAt(0, p11, 0, 0, 0)
                            pBorderPolylineHochkant.AddVertexAt(1, p15, -angleDraw45, 0, 0)
                            pBorderPolylineHochkant.AddVertexAt(2, p13, 0, 0, 0)
                            pBorderPolylineHochkant.AddVertexAt(3, p12, -angleDraw, 0, 0)

                            ' This second polyline exists only for type 5; being non-Nothing is
                            ' what makes the code below close, append, hatch and possibly erase
                            ' it.
                            pBorderPolylineParallel = New Polyline
                            pBorderPolylineParallel.AddVertexAt(0, p15, 0, 0, 0)
                            pBorderPolylineParallel.AddVertexAt(1, p21, angleDraw45, 0, 0)
                            pBorderPolylineParallel.AddVertexAt(2, p22, 0, 0, 0)
                            pBorderPolylineParallel.AddVertexAt(3, p13, angleDraw45, 0, 0)

                    End Select


                    ' Closing the polyline makes the bulge on the last vertex apply to the segment
                    ' back to vertex 0.
                    pBorderPolylineHochkant.Closed = True
                    If newLayerBorderPolyline.IsValid Then
                        pBorderPolylineHochkant.LayerId = newLayerBorderPolyline
                    End If
                    ' The boundary is appended before the fill stage, because createHatch needs
                    ' its ObjectId for the associative loop.
                    ModSp.AppendEntity(pBorderPolylineHochkant)
                    AcTrReg.AddNewlyCreatedDBObject(pBorderPolylineHochkant, True)


                    ' Only type 5 gets here with a second polyline.
                    If Not pBorderPolylineParallel Is Nothing Then
                        pBorderPolylineParallel.Closed = True
                        If newLayerBorderPolyline.IsValid Then
                            pBorderPolylineParallel.LayerId = newLayerBorderPolyline
                        End If
                        ModSp.AppendEntity(pBorderPolylineParallel)
                        AcTrReg.AddNewlyCreatedDBObject(pBorderPolylineParallel, True)
                    End If


                End If


                ' Fill stage. It needs the corners, width, length and angle computed above, and
                ' for types 3 to 5 it needs the boundary polylines already in the database.
                If ContinueProcessing = True Then
                    If pDrawHatch Then

                        If ModSp Is Nothing Then
                            ModSp = TORTERIOAcadConn.TORTERIOAcTools.getModelSpace(AcTrReg, AcadDoc.Database, OpenMode.ForWrite)
                        End If

                        'create hatch
                        Dim newLayerHatch As ObjectId = CBoxToolsCAD.createLayer(AcTrReg, AcadDoc.Database, pLayerNameHatch, False)

                        Select Case pInsulationTypeName

                            Case InsulationTypeConverter.pInsulationTypesToShowDE(0), InsulationTypeConverter.pInsulationTypesToShowEN(0)
                                ' Spacing is a third of the width times HatchScale. It is then
                                ' recomputed so a whole number of teeth fits the length exactly.
                                ' Example: length 10, width 3.3 and scale 1 give 1.1, then 10 /
                                ' 1.1 = 9.09, which rounds to 9 teeth at spacing 1.111. Math.Round
                                ' rounds half to even, so 2.5 becomes 2. At least one tooth is drawn.
                                Dim distance As Double = (BreiteElementeNichtparallel / 3) * pHatchScale
                                Dim HatchArc As Integer = Math.Max(1, CInt(Math.Round(BreiteElementeParallel / distance, 0)))
                                distance = BreiteElementeParallel / HatchArc

                                ' The zigzag is an open polyline in the local frame, along the
                                ' bottom edge from 0 to the length.
                                Dim pBoudaryPolyline2d As New Polyline
                                Dim p05 As Point2d
                                ' Each tooth adds a bottom point and a top point, and the closing
                                ' point below adds one more, so n teeth give 2n + 1 vertices;
                                ' spacing 1.111 and width 3.3 give (0,0), (0.556,3.3), (1.111,0)
                                ' and so on.
                                For CtrPt2 As Integer = 0 To HatchArc - 1
                                    Dim p0 As New Point2d(CtrPt2 * distance, 0)
                                    pBoudaryPolyline2d.AddVertexAt(pBoudaryPolyline2d.NumberOfVertices, p0, 0, 0, 0)
                                    Dim p2 As New Point2d((CtrPt2 + 0.5) * distance, BreiteElementeNichtparallel)
                                    pBoudaryPolyline2d.AddVertexAt(pBoudaryPolyline2d.NumberOfVertices, p2, 0, 0, 0)
                                Next
                                ' The last vertex lands exactly on the length, because the spacing
                                ' was recomputed from the rounded tooth count.
                                p05 = New Point2d(HatchArc * distance, 0)
                                pBoudaryPolyline2d.AddVertexAt(pBoudaryPolyline2d.NumberOfVertices, p05, 0, 0, 0)
                                ' Same order as for the boundary: rotate about the origin, then
                                ' move onto P1.
                                pBoudaryPolyline2d.TransformBy(Matrix3d.Rotation(AngleMainAxis, New Vector3d(0, 0, 1), Point3d.Origin))
                                pBoudaryPolyline2d.TransformBy(Matrix3d.Displacement(Point3d.Origin.GetVectorTo(Point3FourCol(0))))

                                If newLayerHatch.IsValid Then
                                    pBoudaryPolyline2d.LayerId = newLayerHatch
                                End If
                                ModSp.AppendEntity(pBoudaryPolyline2d)
                                AcTrReg.AddNewlyCreatedDBObject(pBoudaryPolyline2d, True)


                            ' Types 1 and 2 share one wave drawing and differ only in their key.
                            Case InsulationTypeConverter.pInsulationTypesToShowDE(1), InsulationTypeConverter.pInsulationTypesToShowEN(1), InsulationTypeConverter.pInsulationTypesToShowDE(2), InsulationTypeConverter.pInsulationTypesToShowEN(2)
                                ' Spacing follows the same rounding as the zigzag above.
                                Dim distance As Double = (BreiteElementeNichtparallel / 3) * pHatchScale
                                Dim HatchArc As Integer = Math.Max(1, CInt(Math.Round(BreiteElementeParallel / distance, 0)))
                                distance = BreiteElementeParallel / HatchArc
                                ' The arcs rise half a spacing from each edge, so the spacing must
                                ' stay below the width; length 10, width 3.3 and scale 3 give
                                ' spacing 3.333, which is rejected.
                                If distance >= BreiteElementeNichtparallel Then
                                    If CBoxBase.LanguageCodeShort.ToUpper.StartsWith("DE") Then
                                        TORTERIOTools.TORTERIOMessaging.MessageAdd2("Breite zu klein für Bögen, nicht zulässig.", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.Fehler, False, Nothing)
                                    Else
                                        TORTERIOTools.TORTERIOMessaging.MessageAdd2("Width too small to draw arcs, not valid.", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.Fehler, False, Nothing)
                                    End If
                                    ' Clearing the flag skips the commit, so the boundary polyline
                                    ' already appended is discarded along with everything else.
                                    ContinueProcessing = False
                                End If

                                If ContinueProcessing = True Then
                                    ' A bulge is the tangent of a quarter of the arc's included
                                    ' angle, so tan(π/8) makes each arc a 90 degree quarter
                                    ' circle.
                                    Dim angleArc45 As Double = Tan(Math.PI / 8)
                                    Dim pBoudaryPolyline2d As New Polyline
                                    Dim p05 As Point2d
                                    ' Each period adds six vertices that alternate between the
                                    ' bottom and top edges, so n periods give 6n + 1 vertices;
                                    ' negative bulges bend the arcs the other way.
                                    For CtrPt2 As Integer = 0 To HatchArc - 1
                                        '1. linkes Muldentiefstes
                                        Dim p0 As New Point2d(CtrPt2 * distance, 0)
                                        pBoudaryPolyline2d.AddVertexAt(pBoudaryPolyline2d.NumberOfVertices, p0, angleArc45, 0, 0)
                                        '2. Kuppe erster Verdickungsbogen
                                        Dim p2 As New Point2d((CtrPt2 + 0.5) * distance, distance * 0.5)
                                        pBoudaryPolyline2d.AddVertexAt(pBoudaryPolyline2d.NumberOfVertices, p2, 0, 0, 0)
                                        '3. hängendes Kuppe erster Verdickungsbogen
                                        Dim p3 As New Point2d(CtrPt2 * distance, BreiteElementeNichtparallel - distance * 0.5)
                                        pBoudaryPolyline2d.AddVertexAt(pBoudaryPolyline2d.NumberOfVertices, p3, -angleArc45, 0, 0)
                                        '4. hängendes äußere Muldentiefstes
                                        Dim p1 As New Point2d((CtrPt2 + 0.5) * distance, BreiteElementeNichtparallel)
                                        pBoudaryPolyline2d.AddVertexAt(pBoudaryPolyline2d.NumberOfVertices, p1, -angleArc45, 0, 0)
                                        '5. zweiter Verdickungsbogen 
                                        Dim p4 As New Point2d((CtrPt2 + 1) * distance, BreiteElementeNichtparallel - distance * 0.5)
                                        pBoudaryPolyline2d.AddVertexAt(pBoudaryPolyline2d.NumberOfVertices, p4, 0, 0, 0)
                                        '6. kuppe zweiter verdickungsbogen
                                        Dim p5 As New Point2d((CtrPt2 + 0.5) * distance, distance * 0.5)
                                        pBoudaryPolyline2d.AddVertexAt(pBoudaryPolyline2d.NumberOfVertices, p5, angleArc45, 0, 0)
                                    Next
                                    ' The closing vertex sits on the bottom edge at the full
                                    ' length.
                                    p05 = New Point2d(HatchArc * distance, 0)
                                    pBoudaryPolyline2d.AddVertexAt(pBoudaryPolyline2d.NumberOfVertices, p05, 0, 0, 0)

                                    If newLayerHatch.IsValid Then
                                        pBoudaryPolyline2d.LayerId = newLayerHatch
                                    End If
                                    pBoudaryPolyline2d.TransformBy(Matrix3d.Rotation(AngleMainAxis, New Vector3d(0, 0, 1), Point3d.Origin))
                                    pBoudaryPolyline2d.TransformBy(Matrix3d.Displacement(Point3d.Origin.GetVectorTo(Point3FourCol(0))))
                                    ModSp.AppendEntity(pBoudaryPolyline2d)
                                    AcTrReg.AddNewlyCreatedDBObject(pBoudaryPolyline2d, True)
                                End If


                            ' Types 3 to 5 fill the closed boundary with a predefined pattern, at
                            ' the axis angle plus the user rotation.
                            Case InsulationTypeConverter.pInsulationTypesToShowDE(3), InsulationTypeConverter.pInsulationTypesToShowEN(3)
                                'hatch ansi37
                                If Not pBorderPolylineHochkant Is Nothing Then
                                    Call createHatch(AcTrReg, ModSp, "ANSI37", pBorderPolylineHochkant, newLayerHatch, AngleMainAxis)
                                End If

                            Case InsulationTypeConverter.pInsulationTypesToShowDE(4), InsulationTypeConverter.pInsulationTypesToShowEN(4)
                                If Not pBorderPolylineHochkant Is Nothing Then
                                    Call createHatch(AcTrReg, ModSp, "DOTS", pBorderPolylineHochkant, newLayerHatch, AngleMainAxis)
                                End If

                            ' Type 5 gets two hatches: DOTS in the first part and ANSI37 in the
                            ' second part.
                            Case InsulationTypeConverter.pInsulationTypesToShowDE(5), InsulationTypeConverter.pInsulationTypesToShowEN(5)
                                If Not pBorderPolylineHochkant Is Nothing Then
                                    Call createHatch(AcTrReg, ModSp, "DOTS", pBorderPolylineHochkant, newLayerHatch, AngleMainAxis)
                                End If
                                If Not pBorderPolylineParallel Is Nothing Then
                                    Call createHatch(AcTrReg, ModSp, "ANSI37", pBorderPolylineParallel, newLayerHatch, AngleMainAxis)
                                End If

                            ' Type 6 draws two open polylines along the rectangle's diagonals,
                            ' corner 0 to corner 2 and corner 1 to corner 3, on the hatch layer.
                            Case InsulationTypeConverter.pInsulationTypesToShowDE(6), InsulationTypeConverter.pInsulationTypesToShowEN(6)

                                Dim lineDiagonal02 As New Polyline
                                lineDiagonal02.AddVertexAt(0, New Point2d(Point3FourCol(0).X, Point3FourCol(0).Y), 0, 0, 0)
                                lineDiagonal02.AddVertexAt(1, New Point2d(Point3FourCol(2).X, Point3FourCol(2).Y), 0, 0, 0)
                                If newLayerHatch.IsValid Then
                                    lineDiagonal02.LayerId = newLayerHatch
                                End If
                                ModSp.AppendEntity(lineDiagonal02)
                                AcTrReg.AddNewlyCreatedDBObject(lineDiagonal02, True)


                                Dim lineDiagonal13 As New Polyline
                                lineDiagonal13.AddVertexAt(0, New Point2d(Point3FourCol(1).X, Point3FourCol(1).Y), 0, 0, 0)
                                lineDiagonal13.AddVertexAt(1, New Point2d(Point3FourCol(3).X, Point3FourCol(3).Y), 0, 0, 0)
                                If newLayerHatch.IsValid Then
                                    lineDiagonal13.LayerId = newLayerHatch
                                End If
                                ModSp.AppendEntity(lineDiagonal13)
                                AcTrReg.AddNewlyCreatedDBObject(lineDiagonal13, True)

                        End Select


                    End If
                End If

                ' Erasing comes after the fill stage because the hatches were built from these
                ' boundaries; the erased entities stay in the transaction and remain erased when
                ' it commits.
                If Not pDrawOutline Then
                    'erase polyline
                    If Not pBorderPolylineHochkant Is Nothing Then
                        pBorderPolylineHochkant.Erase()
                    End If
                    If Not pBorderPolylineParallel Is Nothing Then
                        pBorderPolylineParallel.Erase()
                    End If

                End If


                ' The commit depends only on ContinueProcessing here, since SetBackToCallerClass
                ' is set to False only in the Catch block.
                If SetBackToCallerClass = True AndAlso ContinueProcessing = True Then
                    AcTrReg.Commit()
                End If


            Catch ex As System.Exception
                ' Any exception is reported together with the exception object, and the method
                ' then returns False without committing.
                If CBoxBase.LanguageCodeShort.ToUpper.StartsWith("DE") Then
                    TORTERIOTools.TORTERIOMessaging.MessageAdd2("Fehler bei Erstellung der Dämmungsdarstellung.", ex, TORTERIOTools.TORTERIOMessaging.MsgTypes.Fehler, False, Nothing)
                Else
                    TORTERIOTools.TORTERIOMessaging.MessageAdd2("Error creating display representation of the insulation.", ex, TORTERIOTools.TORTERIOMessaging.MsgTypes.Fehler, False, Nothing)
                End If

                SetBackToCallerClass = False
            Finally
                ' Disposing an uncommitted transaction aborts it, which drops every entity
                ' appended in this run.
                If Not AcTrReg Is Nothing Then
                    AcTrReg.Dispose()
                    AcTrReg = Nothing
                End If
                If Not PlLck Is Nothing Then
                    PlLck.Dispose()
                End If
            End Try

        Else
            'feature not enabled
            If CBoxBase.LanguageCodeShort.ToUpper.StartsWith("DE") Then
                ' The message names the registered application and the executing assembly, so the
                ' missing activation can be identified.
                TORTERIOTools.TORTERIOMessaging.MessageAdd2("Modul nicht aktiviert (" & TORTERIORegAppName & "/" & System.Reflection.Assembly.GetExecutingAssembly().GetName().Name & ").", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.Fehler, False, Nothing)
            Else
                TORTERIOTools.TORTERIOMessaging.MessageAdd2("Module not activated (" & TORTERIORegAppName & "/" & System.Reflection.Assembly.GetExecutingAssembly().GetName().Name & ").", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.Fehler, False, Nothing)
            End If
            SetBackToCallerClass = False

        End If


        ' Returns True unless activation failed or an exception was caught.
        Return SetBackToCallerClass

    End Function

    ''' <summary>
    ''' Adds one associative hatch, with a predefined pattern, inside the given closed polyline; the
    ''' polyline must already be in the database, because its ObjectId forms the loop.
    ''' </summary>
    Private Sub createHatch(ByRef TrAct As Transaction, ByRef ModSp As BlockTableRecord, ByVal HatchPatternName As String, ByRef BorderCurve As Polyline, ByRef LayerID As ObjectId, ByVal BaseAngle As Double)

        Dim pNewHatch As New Hatch
        ' The hatch is appended and registered with the transaction before its loop is set,
        ' because an associative hatch must already be in the database when loops given by
        ' ObjectIds are appended.
        ModSp.AppendEntity(pNewHatch)
        TrAct.AddNewlyCreatedDBObject(pNewHatch, True)

        'hatch details
        pNewHatch.Associative = True
        pNewHatch.PatternScale = pHatchScale
        Dim pColl As New ObjectIdCollection(New ObjectId() {BorderCurve.ObjectId})
        ' The boundary is the one external loop, so the whole closed polyline, arcs included, is
        ' filled.
        pNewHatch.AppendLoop(HatchLoopTypes.External, pColl)
        If LayerID.IsValid Then
            pNewHatch.LayerId = LayerID
        End If
        'create hatch
        pNewHatch.SetHatchPattern(HatchPatternType.PreDefined, HatchPatternName)


        ' The rotation is converted from degrees to radians and added to the axis angle; an axis
        ' of 0.5 rad and 30 degrees give about 1.024 rad.
        pNewHatch.PatternAngle = BaseAngle + (pHatchRotationDegree / 180 * Math.PI)

        ' Computes the hatch geometry after the pattern, scale and angle have been set.
        pNewHatch.EvaluateHatch(True)

    End Sub


    ''' <summary>
    ''' The setter stores any string without checking it; through the grid the converter supplies a
    ''' key, or an empty string for a label it does not know.
    ''' </summary>
    <Browsable(True)>
    <DisplayName("Dämmung")>
    <Description("Typ der Dämmung" & vbNewLine & "Type of insulation")>
    <Category("Function-Details")>
    <TypeConverter(GetType(InsulationTypeConverter))>
    Public Property InsulationTypeName As String
        Get
            Return pInsulationTypeName
        End Get
        Set(value As String)
            pInsulationTypeName = value
        End Set
    End Property

    <Browsable(True)>
    <DisplayName("Füllung Layer")>
    <Description("Layer der Füllung. " & vbNewLine & "Layer to create the filling/hatch on.")>
    <Category("Function-Details")>
    Public Property LayerNameHatch As String
        Get
            Return pLayerNameHatch
        End Get
        Set(value As String)
            ' Null or empty becomes an empty name. A trimmed name with a disallowed character
            ' shows a message and keeps the previous value; anything else is stored trimmed.
            If String.IsNullOrEmpty(value) Then
                pLayerNameHatch = ""
            ElseIf value.Trim.IndexOfAny(CBoxToolsCAD.CBoxConstants.DisallowedCharForNAMES) >= 0 Then
                MsgBox("Layername contains invalid characters (not allowed: '" & CBoxToolsCAD.CBoxConstants.DisallowedCharForNAMES & "').")
            Else
                pLayerNameHatch = value.Trim

            End If
        End Set
    End Property

    ''' <summary>
    ''' Read-only in the grid and excluded from XML serialization by XmlIgnore.
    ''' </summary>
    <Browsable(True)>
    <XmlIgnore>
    <DisplayName("Schraffur Muster")>
    <Description("Schraffurmuster. " & vbNewLine & "Hatch pattern name.")>
    <Category("Function-Details")>
    <[ReadOnly](True)>
    Public ReadOnly Property HatchPattern As String
        Get
            Return pHatchPattern
        End Get
    End Property

    ''' <summary>
    ''' Any value is stored without a range check; it is read only in createHatch, so it affects
    ''' types 3 to 5 only.
    ''' </summary>
    <Browsable(True)>
    <DisplayName("Füllung Drehung")>
    <DefaultValue(0)>
    <Description("Drehung der Füllung (0-360). " & vbNewLine & "Filling/hatch rotation (0 to 360).")>
    <Category("Function-Details")>
    Public Property HatchRotationDegree As Double
        Get
            Return pHatchRotationDegree
        End Get
        Set(value As Double)
            pHatchRotationDegree = value
        End Set
    End Property

    <Browsable(True)>
    <DisplayName("Füllung Skalierung")>
    <DefaultValue(1.0)>
    <Description("Skalierung der Füllung (> 0.0). " & vbNewLine & "Filling/hatch scaling (> 0.0).")>
    <Category("Function-Details")>
    Public Property HatchScale As Double
        Get
            Return pHatchScale
        End Get
        Set(value As Double)
            ' Zero and negative values show a message and keep the previous scale.
            If value <= 0 Then
                MsgBox("Füllungskalierung muss > 0.0 sein.")
            Else
                pHatchScale = value
            End If
        End Set
    End Property

    <Browsable(True)> <DefaultValue(True)>
    <DisplayName("Füllung erzeugen")>
    <Description("Füllung erstellen/generieren." & vbNewLine & "Filling/hatch create.")>
    <Category("Function-Details")>
    Public Property DrawHatch As Boolean
        Get
            Return pDrawHatch
        End Get
        Set(value As Boolean)
            pDrawHatch = value
        End Set
    End Property


    <Browsable(True)>
    <DisplayName("Umgrenzung Layer")>
    <Description("Layer der Umgrenzungspolylinie. " & vbNewLine & "Layer to create the boundary polyline on.")>
    <Category("Function-Details")>
    Public Property LayerNameBorder As String
        Get
            Return pLayerNameBorder
        End Get
        Set(value As String)
            ' Same rules as LayerNameHatch: empty allowed, disallowed characters rejected with a
            ' message, otherwise stored trimmed.
            If String.IsNullOrEmpty(value) Then
                pLayerNameBorder = ""
            ElseIf value.Trim.IndexOfAny(CBoxToolsCAD.CBoxConstants.DisallowedCharForNAMES) >= 0 Then
                MsgBox("Layername contains invalid characters (not allowed: '" & CBoxToolsCAD.CBoxConstants.DisallowedCharForNAMES & "').")
            Else
                pLayerNameBorder = value.Trim

            End If
        End Set
    End Property

    <Browsable(True)> <DefaultValue(True)>
    <DisplayName("Umgrenzung erzeugen")>
    <Description("Umgrenzung erstellen/generieren." & vbNewLine & "Boundary create.")>
    <Category("Function-Details")>
    Public Property DrawOutline As Boolean
        Get
            Return pDrawOutline
        End Get
        Set(value As Boolean)
            pDrawOutline = value
        End Set
    End Property


#Region "Converter"


    ''' <summary>
    ''' Presents the insulation type as an exclusive drop-down: the list holds keys, ConvertTo shows
    ''' them as labels for the current language, and ConvertFrom maps a chosen label back to its
    ''' key.
    ''' </summary>
    Class InsulationTypeConverter
        Inherits StringConverter

        Friend Shared pColl As Collection
        ''' <summary>
        ''' These keys are the values InsulationTypeName holds, and their index positions line up
        ''' with both label arrays.
        ''' </summary>
        Friend Shared pInsulationTypesToUse() As String = {"Hart", "Weich", "Steinwolle", "Dichtband", "Anschlussfuge", "Anschlussfuge + Dichtband", "Distanzklotz"} 'NEVER CHANGE!
        'Solid, vapour retarder, edge space, closure joint, mineralwool, closure joint + vapour retarder, spacer
        Friend Shared pInsulationTypesToShowDE() As String = {"Hart", "Weich", "Steinwolle", "Dichtband", "Anschlussfuge", "Anschlussfuge + Dichtband", "Distanzklotz"} 'can be changed to any language, this is JUST the display to the user
        ''' <summary>
        ''' Only the first two English labels differ from the German ones; the other entries are
        ''' identical in both arrays.
        ''' </summary>
        Friend Shared pInsulationTypesToShowEN() As String = {"Strong", "Soft", "Steinwolle", "Dichtband", "Anschlussfuge", "Anschlussfuge + Dichtband", "Distanzklotz"} 'can be changed to any language, this is JUST the display to the user

        Public Overrides Function GetStandardValuesSupported(ByVal context As ITypeDescriptorContext) As Boolean
            ' Tells the grid that a fixed list of values is offered.
            Return True
        End Function

        Public Overrides Function GetStandardValuesExclusive(ByVal context As ITypeDescriptorContext) As Boolean
            ' Exclusive, so the grid allows only values from the list and no free text.
            Return True
        End Function

        ''' <summary>
        ''' Offers the keys themselves; the grid shows each one through ConvertTo.
        ''' </summary>
        Public Overrides Function GetStandardValues(ByVal context As ITypeDescriptorContext) As TypeConverter.StandardValuesCollection
            'use names for lookup!
            Return New StandardValuesCollection(pInsulationTypesToUse)
        End Function

        ''' <summary>
        ''' Looks only in the label array of the current language; with English active, the German
        ''' label "Weich" matches nothing and yields an empty string.
        ''' </summary>
        Public Overrides Function ConvertFrom(ByVal context As ITypeDescriptorContext, ByVal culture As Globalization.CultureInfo, ByVal value As Object) As Object
            'convert from display strings to values!

            Dim valueConv As String = ""
            Dim pInsulationTypesToShow() As String = pInsulationTypesToShowEN
            If CBoxBase.LanguageCodeShort.ToUpper.StartsWith("DE") Then
                pInsulationTypesToShow = pInsulationTypesToShowDE
            End If
            ' The loop walks the bounds of pInsulationTypesToUse but reads pInsulationTypesToShow,
            ' which relies on equal lengths.
            For x = pInsulationTypesToUse.GetLowerBound(0) To pInsulationTypesToUse.GetUpperBound(0)
                If pInsulationTypesToShow(x) = CStr(value) Then
                    valueConv = pInsulationTypesToUse(x)
                    Exit For
                End If
            Next
            Return valueConv
        End Function

        ''' <summary>
        ''' Looks up the key's index and returns the label for the current language; an unknown key
        ''' falls back to the label at index 0, and destinationType is not consulted.
        ''' </summary>
        Public Overrides Function ConvertTo(ByVal context As ITypeDescriptorContext, ByVal culture As Globalization.CultureInfo, ByVal value As Object, ByVal destinationType As Type) As Object
            'input value is just the value, not the display string
            'returns display string!
            Dim displayString As String = pInsulationTypesToShowEN(0)
            If CBoxBase.LanguageCodeShort.ToUpper.StartsWith("DE") Then
                displayString = pInsulationTypesToShowDE(0)
            End If
            For j = pInsulationTypesToUse.GetLowerBound(0) To pInsulationTypesToUse.GetUpperBound(0)
                'get only name
                If pInsulationTypesToUse(j) = CStr(value) Then
                    If CBoxBase.LanguageCodeShort.ToUpper.StartsWith("DE") Then
                        displayString = pInsulationTypesToShowDE(j)
                    Else
                        displayString = pInsulationTypesToShowEN(j)
                    End If
                    Exit For
                End If
            Next

            'Return code based (language dependent)
            Return displayString

        End Function


    End Class

#End Region

End Class
