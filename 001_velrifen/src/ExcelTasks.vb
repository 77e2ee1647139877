' Declares an empty public class, with the Office interop namespace imported.
Imports Microsoft.Office.Interop

Public Class ExcelTasks


End Class
