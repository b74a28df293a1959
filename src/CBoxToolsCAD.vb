Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry

''' <summary>
''' Drawing tools shared by the function modules.
''' </summary>
Public Class CBoxToolsCAD

    Public Class CBoxConstants
        ''' <summary>
        ''' Group name of user-specific functions, by LanguageCodeAsInt: German, English.
        ''' </summary>
        Public Shared ReadOnly CBoxGroupName_USERSPEC() As String = {"Benutzerspezifisch", "User specific"}
        ''' <summary>
        ''' Characters that the CAD host does not allow in a layer name.
        ''' </summary>
        Public Shared ReadOnly DisallowedCharForNAMES() As Char = "<>/\"":;?*|,=`".ToCharArray
    End Class

    ''' <summary>
    ''' The id of the drawing's layer of that name, created when it is missing; ObjectId.Null for
    ''' an empty name. SetCurrent makes the layer the current one.
    ''' </summary>
    Public Shared Function createLayer(ByVal AcTr As Transaction, ByVal AcDb As Database, ByVal LayerName As String, ByVal SetCurrent As Boolean) As ObjectId
        If String.IsNullOrEmpty(LayerName) Then
            Return ObjectId.Null
        End If
        Dim LayerTbl As LayerTable = AcTr.GetObject(AcDb.LayerTableId, OpenMode.ForWrite)
        Dim LayerId As ObjectId
        If LayerTbl.Has(LayerName) Then
            LayerId = LayerTbl(LayerName)
        Else
            Dim NewLayer As New LayerTableRecord With {.Name = LayerName}
            LayerId = LayerTbl.Add(NewLayer)
            AcTr.AddNewlyCreatedDBObject(NewLayer, True)
        End If
        If SetCurrent Then
            AcDb.Clayer = LayerId
        End If
        Return LayerId
    End Function

    ''' <summary>
    ''' The point at Distance from BasePoint in the direction Angle (radians).
    ''' </summary>
    Public Shared Function PolarPoint2D(ByVal BasePoint As Point2d, ByVal Angle As Double, ByVal Distance As Double) As Point2d
        Return New Point2d(BasePoint.X + Distance * Math.Cos(Angle), BasePoint.Y + Distance * Math.Sin(Angle))
    End Function

End Class
