Imports GalaSoft.MvvmLight.Threading
Imports System.IO
Imports System.Diagnostics
Imports System.Runtime.InteropServices.Marshal
Imports System.Security.Permissions
Imports QuickZip.UserControls.HtmlTextBlock
Imports velrifen.SearchQueries
Imports MahApps.Metro.Controls

Partial Public Class MainWindow
    Inherits MetroWindow

    ''' <summary>
    ''' Chooses the button set of MessageBoxLog. ThreeOptions shows only the buttons whose caption
    ''' is not empty.
    ''' </summary>
    Enum DisplayTypes
        DisplayOK
        DisplayYesNo
        ThreeOptions
    End Enum

    ''' <summary>
    ''' MessageBoxLog gives its own title only to error, alarm and warning. The other types get the
    ''' generic message title.
    ''' </summary>
    Enum LogTypes
        LogTypeError
        LogTypAlarm
        LogTypWarning
        LogTypInformation
        LogTypQuestion
    End Enum

    Enum ProductTypes
        ProdTypeBasic
        ProdTypeAdvanced
        ProdTypeManager
        ProdTypeManager2
        ProdTypeManager3
        ProdTypeGold
        Debugger
    End Enum

    Enum GridMode
        EditMode
        AnswerMode
        ArchivMode
    End Enum

    Private Delegate Sub UpdateProgressBarDelegate(ByVal dp As System.Windows.DependencyProperty, ByVal value As Object)
End Class
