' Stand-in of the CAD host's runtime API (Autodesk.AutoCAD.Runtime): the attribute that names a
' command, which the host program looks for in a loaded plug-in.
Namespace Autodesk.AutoCAD.Runtime

    <AttributeUsage(AttributeTargets.Method)>
    Public NotInheritable Class CommandMethodAttribute
        Inherits Attribute

        Public ReadOnly Property GlobalName As String

        Public Sub New(globalName As String)
            Me.GlobalName = globalName
        End Sub
    End Class

End Namespace
