Imports velrifen

''' <summary>The program's start, before the database is connected.</summary>
Public Class StartupTests

    <Fact>
    Public Sub TextsAskedForBeforeTheDatabaseConnectsComeFromTheBuiltInLists()
        Assert.Equal("Update failed!", TranslateHelper.Translate(TranslationConstants.UPDATE_FAILED, "0", "Update failed."))
        Assert.Equal("Fehler beim Downloaden.", TranslateHelper.Translate(TranslationConstants.DOWNLOAD_ERROR, "DE", "Download error."))
    End Sub

End Class
