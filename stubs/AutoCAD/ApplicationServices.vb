' Stand-in of the CAD host's application API (Autodesk.AutoCAD.ApplicationServices): one active
' document with an empty drawing, and only the members that the plug-in calls.
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput

Namespace Autodesk.AutoCAD.ApplicationServices

    Public NotInheritable Class Application
        Public Shared ReadOnly Property DocumentManager As New DocumentCollection
    End Class

    Public Class DocumentCollection
        Public ReadOnly Property MdiActiveDocument As New Document
    End Class

    ''' <summary>A document with an empty drawing.</summary>
    Public Class Document
        Public ReadOnly Property Database As New Database
        Public ReadOnly Property Editor As New Editor

        Public Function LockDocument() As DocumentLock
            Return New DocumentLock
        End Function
    End Class

    ''' <summary>Only one command runs at a time here, so the lock holds nothing.</summary>
    Public Class DocumentLock
        Implements IDisposable

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

End Namespace
