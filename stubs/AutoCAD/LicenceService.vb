' Stand-in of the licence service, a server of the plug-in's maker that can't be had here. It
' always refuses: no module is activated on this installation.
Namespace TORTERIOLicence

    Public NotInheritable Class LicenceService
        ''' <summary>
        ''' Whether the module (its RegApp name and id, the companies it is limited to, its
        ''' assembly's name) is activated. Always False.
        ''' </summary>
        Public Shared Function IsActivated(regAppName As String, regAppId As String, limitedToCompanies As String, assemblyName As String) As Boolean
            Return False
        End Function
    End Class

End Namespace
