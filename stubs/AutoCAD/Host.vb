' Stand-in of the CAD host program: "mono acad.exe PLUGIN.dll" loads the plug-in, reads command
' names from standard input, runs the method marked with that CommandMethod, and after each
' command lists the model space of the active drawing.
Imports System.Reflection
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Runtime

Module Host

    Sub Main(args As String())
        Dim commands As New Dictionary(Of String, MethodInfo)(StringComparer.OrdinalIgnoreCase)
        For Each path In args
            For Each type In Assembly.LoadFrom(path).GetTypes()
                For Each method In type.GetMethods()
                    Dim command = method.GetCustomAttribute(Of CommandMethodAttribute)()
                    If command IsNot Nothing Then commands(command.GlobalName) = method
                Next
            Next
        Next
        Do
            Console.Write("Command: ")
            Dim name = Console.ReadLine()
            If name Is Nothing Then Exit Do
            Dim method As MethodInfo = Nothing
            If Not commands.TryGetValue(name.Trim, method) Then
                If name.Trim <> "" Then Console.WriteLine("Unknown command """ & name.Trim & """.")
                Continue Do
            End If
            ' An instance method gets a new instance on each run here, whereas AutoCAD keeps one
            ' instance per document.
            method.Invoke(If(method.IsStatic, Nothing, Activator.CreateInstance(method.DeclaringType)), Nothing)
            Console.WriteLine()
            ListModelSpace(Application.DocumentManager.MdiActiveDocument.Database)
        Loop
    End Sub

    Private Sub ListModelSpace(db As Database)
        Using tr = db.TransactionManager.StartTransaction()
            Dim blocks As BlockTable = tr.GetObject(db.BlockTableId, OpenMode.ForRead)
            Dim modelSpace As BlockTableRecord = tr.GetObject(blocks(BlockTableRecord.ModelSpace), OpenMode.ForRead)
            Console.WriteLine("Model space: " & modelSpace.Count() & " entities")
            For Each id In modelSpace
                Dim entity As Entity = tr.GetObject(id, OpenMode.ForRead)
                Console.WriteLine(entity.GetType().Name & " on layer " & entity.Layer)
                If TypeOf entity Is Polyline Then ListVertices(entity)
                Dim hatch = TryCast(entity, Hatch)
                If hatch IsNot Nothing Then
                    Console.WriteLine(FormattableString.Invariant($"  pattern {hatch.PatternName}, angle {hatch.PatternAngle:0.####}, scale {hatch.PatternScale:0.####}, associative {hatch.Associative}"))
                    For Each boundary In hatch.Loops
                        Console.WriteLine("  boundary:")
                        ListVertices(boundary)
                    Next
                End If
            Next
        End Using
    End Sub

    Private Sub ListVertices(pl As Polyline)
        For i = 0 To pl.NumberOfVertices - 1
            Console.WriteLine(FormattableString.Invariant($"  {pl.GetPoint2dAt(i)} bulge {pl.GetBulgeAt(i):0.####}"))
        Next
        Console.WriteLine(If(pl.Closed, "  closed", "  open"))
    End Sub

End Module
