' Saves and loads questionnaires as Excel files through Office Interop. Saving first checks that
' an Excel.Application class is registered under HKEY_CLASSES_ROOT. It then exports a clone, so
' the edit-mode clearing in QuestionnaireToExcel leaves the caller's model untouched, and saves to
' the path. An empty path writes nothing. Loading opens the file and passes the workbook to
' ExcelToQuestionnaire.
Imports Microsoft.Win32
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Excel

Public Class QuestionnaireSaveExcel
    Public Shared Sub SaveQuestionnair(q As QuestionnaireModel, outputPath As String)

        Dim exApp As Microsoft.Win32.RegistryKey = Nothing
        Dim hkcr As Microsoft.Win32.RegistryKey = Registry.ClassesRoot
        exApp = hkcr.OpenSubKey("Excel.Application")

        If exApp Is Nothing Then
            MainWindow.QCMsgBox("Excel not available!", MainWindow.LogTypes.LogTypeError)
            Return
        End If

        If String.IsNullOrEmpty(outputPath) = False Then

            'First clone the object to avoid side-effects
            Dim qClone As QuestionnaireModel = QuestionnaireCloner.Clone(q)

            'Change type
            Dim wb As Excel.Workbook = QuestionnaireExcelDataParser.QuestionnaireToExcel(qClone)
            wb.SaveAs(outputPath)

            ' The workbook stays open only when Excel was made visible to the user during export.
            If DBLayer.ReadParameter("OPENEXCELFOREGROUND", "YES") <> "YES" Then
                wb.Close()
            End If

        End If

    End Sub
    ''' <summary>
    ''' Opens the file in a new Excel instance. ExcelToQuestionnaire closes the workbook.
    ''' </summary>
    Public Shared Function LoadQuestionnair(filePath As String) As QuestionnaireModel

        Dim exApp As New Excel.Application

        Dim wb As Excel.Workbook = exApp.Workbooks.Open(filePath)

        Return QuestionnaireExcelDataParser.ExcelToQuestionnaire(wb)
    End Function
End Class
