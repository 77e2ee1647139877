Imports GalaSoft.MvvmLight.Threading
Imports System.IO
Imports System.Diagnostics
Imports System.Runtime.InteropServices.Marshal
Imports System.Security.Permissions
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
    Private Delegate Sub CrossThreadUpdateWithThreadDelegate()

    ''' <summary>Set by the start: False when a file is opened, so the window starts answering it.</summary>
    Public Property StartInEditMode As Boolean = True

    ''' <summary>Set by the start: False for "-check", which turns off the activation prompts.</summary>
    Public Property Clicense As Boolean
        Get
            Return CheckLicense
        End Get
        Set(value As Boolean)
            CheckLicense = value
        End Set
    End Property

    Public Shared SpellCheck As Boolean
    Private rLeft, rTop, rWidth, rHeight As Double
    Private _gridMode As GridMode = GridMode.EditMode

    Public Sub SetHasSelected(ByVal value As Boolean)
        _hasChanged = value
    End Sub

    ''' <summary>
    ''' Records the grid's mode; with forNextModel the layout of the next questionnaire bound
    ''' follows it, the answering layout for every mode but EditMode.
    ''' </summary>
    Public Sub RecordGridMode(ByVal mode As GridMode, ByVal forNextModel As Boolean)
        _gridMode = mode
        If forNextModel Then _isAnswerMode = (mode <> GridMode.EditMode)
    End Sub

    Public Function GetGridMode() As GridMode
        Return _gridMode
    End Function

    ''' <summary>
    ''' The product class and its features come from the licence alone: without a valid, unexpired
    ''' licence the program stays Basic, with no survey management and no CSV or Excel files.
    ''' </summary>
    Private Sub readFeatures()
        productClass = ProductTypes.ProdTypeBasic
        allowALL = False
        SURVEYactive = False
        If (Lizenz.Licensed Or Lizenz.TestLicense) And (Lizenz.Feature(Lizenz.Features.UnlimitedRunTime) Or Lizenz.ExpireDate > Now) Then
            productClass = ProductTypes.ProdTypeAdvanced
            allowALL = True
            If Lizenz.Feature(Lizenz.Features.CGA) Then
                productClass = ProductTypes.ProdTypeManager
                SURVEYactive = True
            End If
        End If
    End Sub

    Private Function GetProductName() As String
        Return ProdTypes(productClass)
    End Function

    ''' <summary>The working area of the primary screen, the largest size a window may take.</summary>
    Public Shared Function GetMaximumFormSize() As System.Drawing.Size
        Return New System.Drawing.Size(CInt(SystemParameters.WorkArea.Width), CInt(SystemParameters.WorkArea.Height))
    End Function

    ''' <summary>Shows the administration menu; the About window calls it on F12.</summary>
    Public Sub ShowAdminMenu()
        mbAdmin.Visibility = Visibility.Visible
    End Sub

    Private Sub MainWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        selectedlanguage = GetLanguage()
        TranslateForm()
        databaseFeatures()
        CheckLicenseandFeatures()
        RecordGridMode(If(StartInEditMode, GridMode.EditMode, GridMode.AnswerMode), True)
        CheckForAutomaticSave()
        If LocalSettings.doAutoSave Then StartAutomaticSave()
        LoadFilesComboBox(False)
        ' The constructor's model is only there for the first layout; a questionnaire that no file
        ' has replaced yet is bound now.
        If datagrid.ItemsSource Is Nothing Then SetDataContext(New QuestionnaireModel)
    End Sub

    Private Sub MainWindow_DataContextChanged(sender As Object, e As DependencyPropertyChangedEventArgs) Handles Me.DataContextChanged
        Dim model = TryCast(e.NewValue, QuestionnaireModel)
        ' The constructor's model (the first one) waits for Loaded, when the database is set up.
        If model Is Nothing Or e.OldValue Is Nothing Then Return
        AddHandler model.Questions.CollectionChanged, AddressOf questions_CollectionChanged
        SetGridDatasource(False, False, _isAnswerMode)
        SetHasSelected(False) ' binding it set the title box, but the document is unchanged
        ActivateSurveyStatus(Nz(model.XID, "") <> "")
    End Sub
End Class
