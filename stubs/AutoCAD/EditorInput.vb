' Stand-in of the CAD host's command line (Autodesk.AutoCAD.EditorInput): prompts are written to
' standard output and points are read from standard input.
Imports System.Globalization
Imports Autodesk.AutoCAD.Geometry

Namespace Autodesk.AutoCAD.EditorInput

    Public Enum PromptStatus
        Cancel = -5002
        OK = 5100
    End Enum

    Public Class PromptPointOptions
        Public Property Message As String
        Public Property BasePoint As Point3d
        Public Property UseBasePoint As Boolean
        Public Property UseDashedLine As Boolean

        Public Sub New(message As String)
            Me.Message = message
        End Sub
    End Class

    Public Class PromptPointResult
        Public ReadOnly Property Status As PromptStatus
        Public ReadOnly Property Value As Point3d

        Friend Sub New(status As PromptStatus, value As Point3d)
            Me.Status = status
            Me.Value = value
        End Sub
    End Class

    Public Class Editor
        ''' <summary>
        ''' Reads a point "x,y" or "x,y,z"; an empty line or the end of input is Esc. Other text is
        ''' refused and the prompt asked again.
        ''' </summary>
        Public Function GetPoint(options As PromptPointOptions) As PromptPointResult
            Do
                Console.Write(options.Message)
                Dim answer = Console.ReadLine()
                If String.IsNullOrWhiteSpace(answer) Then Return New PromptPointResult(PromptStatus.Cancel, Point3d.Origin)
                Dim parts = answer.Split(","c)
                Dim xyz(2) As Double
                Dim valid = parts.Length = 2 OrElse parts.Length = 3
                For i = 0 To parts.Length - 1
                    valid = valid AndAlso Double.TryParse(parts(i), NumberStyles.Float, CultureInfo.InvariantCulture, xyz(i))
                Next
                If valid Then Return New PromptPointResult(PromptStatus.OK, New Point3d(xyz(0), xyz(1), xyz(2)))
                Console.WriteLine("Invalid point.")
            Loop
        End Function

        Public Sub WriteMessage(message As String)
            Console.Write(message)
        End Sub
    End Class

End Namespace
