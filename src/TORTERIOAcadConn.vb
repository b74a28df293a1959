Imports Autodesk.AutoCAD.DatabaseServices

Namespace TORTERIOAcadConn

    Public Class TORTERIOAcTools

        ''' <summary>
        ''' The drawing's model space, opened through its block table in the given mode.
        ''' </summary>
        Public Shared Function getModelSpace(ByVal AcTr As Transaction, ByVal AcDb As Database, ByVal Mode As OpenMode) As BlockTableRecord
            Dim BlockTbl As BlockTable = AcTr.GetObject(AcDb.BlockTableId, OpenMode.ForRead)
            Return AcTr.GetObject(BlockTbl(BlockTableRecord.ModelSpace), Mode)
        End Function

    End Class

End Namespace
