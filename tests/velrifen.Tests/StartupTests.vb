Imports velrifen

''' <summary>The program's start, before the database is connected.</summary>
Public Class StartupTests

    <Fact>
    Public Sub TextsAskedForBeforeTheDatabaseConnectsComeFromTheBuiltInLists()
        ' Language "0" gives a text other than the default passed in, so it comes from the
        ' built-in list; DE gives the German text.
        Assert.Equal("Update failed!", TranslateHelper.Translate(TranslationConstants.UPDATE_FAILED, "0", "Update failed."))
        Assert.Equal("Fehler beim Downloaden.", TranslateHelper.Translate(TranslationConstants.DOWNLOAD_ERROR, "DE", "Download error."))
    End Sub

    <Fact>
    Public Sub FrenchAndSpanishPdfLabelsNameTheirOwnField()
        Assert.Equal("Société", TranslateHelper.Translate(TranslationConstants.PDF_COMPANY, "FR"))
        Assert.Equal("Nom", TranslateHelper.Translate(TranslationConstants.PDF_NAME, "FR"))
        For Each code In {"ES", "FR"}
            ' In Spanish and in French, the answer label and the questioning company label must
            ' differ.
            Assert.NotEqual(TranslateHelper.Translate(TranslationConstants.PDF_ANSWER, code), TranslateHelper.Translate(TranslationConstants.PDF_QUESTIONING_COMPANY, code))
        Next
    End Sub

End Class
