Imports TORTERIO.CBox
Imports Xunit

Public Class SettingsTests

    <Fact>
    Public Sub InsulationTypeShowsDisplayTextsAndStoresKeys()
        Dim Converter As New AcScriptObjects_USERSPECRENNER_Daemmung.InsulationTypeConverter
        ' The list holds seven stored keys, with "Weich" at index 1.
        Assert.Equal(7, Converter.GetStandardValues(Nothing).Count)
        Assert.Equal("Weich", Converter.GetStandardValues(Nothing)(1))
        Drawing.InLanguage("en-US", Sub()
                                        ' ConvertTo turns a stored key into the display text of
                                        ' the current culture, and ConvertFrom maps that text back
                                        ' to the key.
                                        Assert.Equal("Soft", Converter.ConvertTo(Nothing, Nothing, "Weich", GetType(String)))
                                        Assert.Equal("Weich", Converter.ConvertFrom(Nothing, Nothing, "Soft"))
                                    End Sub)
        Drawing.InLanguage("de-DE", Sub()
                                        Assert.Equal("Weich", Converter.ConvertTo(Nothing, Nothing, "Weich", GetType(String)))
                                        Assert.Equal("Hart", Converter.ConvertFrom(Nothing, Nothing, "Hart"))
                                        ' Text that matches no display text converts to an empty
                                        ' key instead of failing.
                                        Assert.Equal("", Converter.ConvertFrom(Nothing, Nothing, "Strong"))
                                    End Sub)
    End Sub

    <Fact>
    Public Sub LayerNamesAreTrimmed()
        ' The setters trim the value, and Nothing becomes an empty string.
        Dim CBoxModule As New AcScriptObjects_USERSPECRENNER_Daemmung With {.LayerNameHatch = "  FUELLUNG ", .LayerNameBorder = Nothing}
        Assert.Equal("FUELLUNG", CBoxModule.LayerNameHatch)
        Assert.Equal("", CBoxModule.LayerNameBorder)
    End Sub

    <Fact>
    Public Sub DescriptionFollowsTheLanguage()
        Dim CBoxModule As New AcScriptObjects_USERSPECRENNER_Daemmung
        ' de-AT also gets the German texts, not only de-DE.
        Drawing.InLanguage("de-AT", Sub()
                                        Assert.Equal("Dämmungsdarstellung generieren", CBoxModule.AcScriptItemName)
                                        Assert.Equal("Dämmungsdarstellung generieren", CBoxModule.AcScriptItemName_DISPLAY)
                                        ' The short description puts the prefix and the name on
                                        ' separate lines, joined by vbNewLine.
                                        Assert.Equal("Benutzerspezifisch: " & vbNewLine & "Dämmungsdarstellung generieren", CBoxModule.AcScriptItemDescription)
                                        Assert.Equal("Dämmungsdarstellung generieren.", CBoxModule.AcScriptItemDescriptionsLong)
                                    End Sub)
        ' fr-FR has no texts of its own and gets the English ones.
        Drawing.InLanguage("fr-FR", Sub()
                                        Assert.Equal("Insultation graphic representation generate", CBoxModule.AcScriptItemName_DISPLAY)
                                        Assert.Equal("User specific: " & vbNewLine & "Insultation graphic representation generate.", CBoxModule.AcScriptItemDescription)
                                        Assert.Equal("Insultation graphic representation generate.", CBoxModule.AcScriptItemDescriptionsLong)
                                    End Sub)
    End Sub

End Class
