Imports System.Windows
Imports velrifen.ws.clsWebservice
Imports System.Windows.Controls
Imports Microsoft.Windows.Controls
Imports MahApps.Metro.Controls

Partial Public Class MainWindow
    Inherits MetroWindow

    ''' <summary>
    ''' Each field is WithEvents, so any Handles clause naming it binds to whatever instance the
    ''' field holds, and assigning a new instance moves those handlers across. Renaming a field
    ''' breaks every Handles clause that uses its name.
    ''' </summary>
    Friend WithEvents mbDBReorg As System.Windows.Controls.MenuItem
    Friend WithEvents mbHelp As System.Windows.Controls.MenuItem
    Friend WithEvents mbHelpinner As System.Windows.Controls.MenuItem
    Friend WithEvents mbAbout As System.Windows.Controls.MenuItem
    Friend WithEvents printingGrid As System.Windows.Controls.Grid
    Friend WithEvents lblName As System.Windows.Controls.TextBlock
    Friend WithEvents lblOpen As System.Windows.Controls.TextBlock
    Friend WithEvents lblOpenFor As System.Windows.Controls.TextBlock
    Friend WithEvents lblButtonString1 As System.Windows.Controls.TextBlock
    Friend WithEvents lblButtonString2 As System.Windows.Controls.TextBlock
    Friend WithEvents txtblk_saveyour As System.Windows.Controls.TextBlock
    Friend WithEvents txtblk_answers As System.Windows.Controls.TextBlock
    Friend WithEvents btn_combobox As System.Windows.Controls.Button
    Friend WithEvents ButtonSurveyProgressold As System.Windows.Controls.Button
    Friend WithEvents TextBoxSurveyProgressold As System.Windows.Controls.TextBox
    Friend WithEvents TextBlock1 As System.Windows.Controls.TextBlock
    Friend WithEvents TextBlock2 As System.Windows.Controls.TextBlock

End Class
