Imports Autodesk.AutoCAD.ApplicationServices

Namespace TORTERIOTools

    Public Class TORTERIOMessaging

        Public Enum MsgTypes
            Fehler
        End Enum

        ''' <summary>
        ''' Writes the message, its type and the exception's message where one is given on the
        ''' command line of AcadDoc (Nothing: the active document), and in a message box as well
        ''' when ShowMessageBox is True.
        ''' </summary>
        Public Shared Sub MessageAdd2(ByVal Text As String, ByVal Ex As System.Exception, ByVal MsgType As MsgTypes, ByVal ShowMessageBox As Boolean, ByVal AcadDoc As Document)
            Dim Msg As String = MsgType.ToString & ": " & Text
            If Not Ex Is Nothing Then
                Msg &= " (" & Ex.Message & ")"
            End If
            If AcadDoc Is Nothing Then
                AcadDoc = Application.DocumentManager.MdiActiveDocument
            End If
            AcadDoc.Editor.WriteMessage(vbLf & Msg & vbLf)
            If ShowMessageBox Then
                MsgBox(Msg)
            End If
        End Sub

    End Class

End Namespace
