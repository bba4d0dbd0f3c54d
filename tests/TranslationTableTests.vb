Imports App.Imaging

Namespace Tests
    ''' <summary>
    ''' Every test that reads or writes ini.xml, or starts MainForm, runs in this one collection, one
    ''' at a time: they share the file beside App.exe and TranslationTable's dictionary.
    ''' </summary>
    <CollectionDefinition("ini.xml")>
    Public Class IniCollection
    End Class

    <Collection("ini.xml")>
    Public Class TranslationTableTests
        ''' <summary>
        ''' ini.xml beside the assembly that holds TranslationTable, the same file MainFormTests
        ''' restores.
        ''' </summary>
        Private Shared ReadOnly IniPath As String = Path.Combine(Path.GetDirectoryName(GetType(TranslationTable).Assembly.Location), "ini.xml")

        <Fact>
        Public Sub LoadsChangesAndSavesIniBesideTheAssembly()
            ' Restored in Finally, so the saved "Manuel" never outlives the test, even when an
            ' assertion fails.
            Dim original As String = File.ReadAllText(IniPath)
            Try
                ' Cleared first, so every value asserted afterwards comes from the file alone.
                TranslationTable.Translations.Clear()
                TranslationTable.LoadTranslations()
                Assert.Equal("Auto", TranslationTable.Translations("Lancement"))
                Assert.True(TranslationTable.Translations.ContainsKey("s5158"))

                TranslationTable.Translations("Lancement") = "Manuel"
                TranslationTable.SaveTranslations()
                ' Clearing and loading again proves that SaveTranslations wrote the change to disk
                ' and did not merely keep it in memory.
                TranslationTable.Translations.Clear()
                TranslationTable.LoadTranslations()
                Assert.Equal("Manuel", TranslationTable.Translations("Lancement"))
            Finally
                File.WriteAllText(IniPath, original)
                TranslationTable.Translations.Clear()
            End Try
        End Sub

        <Fact>
        Public Sub MissingFileThrowsOnLoadAndSave()
            Dim saved As String = IniPath & ".saved"
            ' The file is moved aside rather than deleted, so Finally can put it back. Both Load
            ' and Save must throw while it is absent, so Save does not create the file.
            File.Move(IniPath, saved)
            Try
                Assert.Throws(Of Exception)(Sub() TranslationTable.LoadTranslations())
                Assert.Throws(Of Exception)(Sub() TranslationTable.SaveTranslations())
            Finally
                File.Move(saved, IniPath)
            End Try
        End Sub
    End Class
End Namespace
