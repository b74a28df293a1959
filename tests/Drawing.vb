Imports System.Globalization
Imports System.IO
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports TORTERIO.CBox
Imports Xunit

' The points go through standard input, which all tests share.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The module behind the licence check.
''' </summary>
Public Class LicensedDaemmung
    Inherits AcScriptObjects_USERSPECRENNER_Daemmung

    Public Overrides Function IsActivated(ModuleAssembly As Reflection.Assembly) As Boolean
        Return True
    End Function
End Class

''' <summary>
''' A document on which a module runs as the host runs it, and what its drawing holds afterwards.
''' </summary>
Public Class Drawing
    Public ReadOnly Doc As New Document
    Public Output As String

    ''' <summary>
    ''' Runs the module with the given answers to its prompts; what it writes lands in Output.
    ''' </summary>
    Public Function Run(CBoxModule As CBoxBase, ParamArray Answers() As String) As Boolean
        Dim StdIn = Console.In, StdOut = Console.Out
        Dim Written As New StringWriter
        Console.SetIn(New StringReader(String.Join(vbLf, Answers) & vbLf))
        Console.SetOut(Written)
        Try
            Return CBoxModule.executeFunction(Doc)
        Finally
            Console.SetIn(StdIn)
            Console.SetOut(StdOut)
            Output = Written.ToString
        End Try
    End Function

    Public Function Entities() As List(Of Entity)
        Using Tr = Doc.Database.TransactionManager.StartTransaction
            Dim Blocks As BlockTable = Tr.GetObject(Doc.Database.BlockTableId, OpenMode.ForRead)
            Dim ModelSpace As BlockTableRecord = Tr.GetObject(Blocks(BlockTableRecord.ModelSpace), OpenMode.ForRead)
            Return ModelSpace.Select(Function(Id) CType(Tr.GetObject(Id, OpenMode.ForRead), Entity)).ToList
        End Using
    End Function

    Public Function LayerNames() As List(Of String)
        Using Tr = Doc.Database.TransactionManager.StartTransaction
            Dim Layers As LayerTable = Tr.GetObject(Doc.Database.LayerTableId, OpenMode.ForRead)
            Return Layers.Select(Function(Id) CType(Tr.GetObject(Id, OpenMode.ForRead), LayerTableRecord).Name).ToList
        End Using
    End Function

    ''' <summary>
    ''' Checks a polyline's vertices, each given as x, y, bulge.
    ''' </summary>
    Public Shared Sub AssertVertices(Pl As Polyline, ParamArray XYBulge() As Double)
        Assert.Equal(XYBulge.Length \ 3, Pl.NumberOfVertices)
        For i = 0 To Pl.NumberOfVertices - 1
            Assert.Equal(XYBulge(3 * i), Pl.GetPoint2dAt(i).X, 6)
            Assert.Equal(XYBulge(3 * i + 1), Pl.GetPoint2dAt(i).Y, 6)
            Assert.Equal(XYBulge(3 * i + 2), Pl.GetBulgeAt(i), 6)
        Next
    End Sub

    ''' <summary>
    ''' Runs Action with the given UI language.
    ''' </summary>
    Public Shared Sub InLanguage(Name As String, Action As Action)
        Dim Before = CultureInfo.CurrentUICulture
        CultureInfo.CurrentUICulture = New CultureInfo(Name)
        Try
            Action()
        Finally
            CultureInfo.CurrentUICulture = Before
        End Try
    End Sub
End Class
