Imports Autodesk.AutoCAD.ApplicationServices

''' <summary>
''' Base of every function module: its description, its language and its licence check.
''' </summary>
<Serializable> Public MustInherit Class CBoxBase

    ''' <summary>
    ''' Two-letter code of the current UI language, e.g. "de" or "en".
    ''' </summary>
    Public Shared ReadOnly Property LanguageCodeShort As String
        Get
            Return Globalization.CultureInfo.CurrentUICulture.TwoLetterISOLanguageName
        End Get
    End Property

    ''' <summary>
    ''' The UI language as an index into the per-language constants: 0 German, 1 English (any
    ''' other language too).
    ''' </summary>
    Public Shared ReadOnly Property LanguageCodeAsInt As Integer
        Get
            If LanguageCodeShort.ToUpper.StartsWith("DE") Then
                Return 0
            Else
                Return 1
            End If
        End Get
    End Property

    <ComponentModel.Browsable(False)> Public MustOverride ReadOnly Property AcScriptItemName As String
    <ComponentModel.Browsable(False)> Public MustOverride ReadOnly Property AcScriptItemDescription As String
    <ComponentModel.Browsable(False)> Public MustOverride ReadOnly Property AcScriptItemGroupName As String
    <ComponentModel.Browsable(False)> Public MustOverride ReadOnly Property AcScriptItemEnabled As Boolean

    ''' <summary>
    ''' Default version which might be overwritten by derived class
    ''' </summary>
    <ComponentModel.Browsable(False)> Public Overridable ReadOnly Property AcScriptItemName_DISPLAY As String
        Get
            Return AcScriptItemName
        End Get
    End Property

    Public MustOverride Function AcScriptItemDescriptionsLong() As String
    <ComponentModel.Browsable(False)> Public MustOverride ReadOnly Property ModuleLimitedToCompanies As String
    <ComponentModel.Browsable(False)> Public MustOverride ReadOnly Property DateFunctionIntroduction As String
    <ComponentModel.Browsable(False)> Public MustOverride ReadOnly Property DateFunctionLastUpdate As String
    <ComponentModel.Browsable(False)> Public MustOverride ReadOnly Property TORTERIORegAppName As String
    <ComponentModel.Browsable(False)> Public MustOverride ReadOnly Property TORTERIORegAppID As String
    Public MustOverride Function initAssembly(Path As String) As Boolean
    Public MustOverride Function executeFunction(ByVal AcadDoc As Document) As Boolean

    ''' <summary>
    ''' Asks the licence service whether this module is activated for the given assembly.
    ''' </summary>
    Public Overridable Function IsActivated(ByVal ModuleAssembly As Reflection.Assembly) As Boolean
        Return TORTERIOLicence.LicenceService.IsActivated(TORTERIORegAppName, TORTERIORegAppID, ModuleLimitedToCompanies, ModuleAssembly.GetName().Name)
    End Function

End Class
