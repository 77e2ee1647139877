' An MVVM Light locator whose shared constructor makes SimpleIoc the service locator and registers
' QuestionnaireModel, so Main resolves through that container. The remaining properties supply
' bindable lists: raw QuestionType values, the same values paired with translated Description
' texts, and answer statuses loaded from tbl_answeritemstatus and paired with their translations.
Imports GalaSoft.MvvmLight
Imports GalaSoft.MvvmLight.Ioc
Imports CommonServiceLocator
Imports System.Windows

Namespace ViewModels
    Public Class ViewModelLocator

        ''' <summary>
        ''' The shared constructor runs once before first use; the design-mode branch is empty, so
        ''' the designer gets the same registration as runtime.
        ''' </summary>
        Shared Sub New()
            ServiceLocator.SetLocatorProvider(Function() SimpleIoc.Default)

            If ViewModelBase.IsInDesignModeStatic Then

            End If
            SimpleIoc.Default.Register(Of QuestionnaireModel)()
        End Sub

        Public ReadOnly Property Main As QuestionnaireModel
            Get
                ' SimpleIoc caches the default instance, so every read of Main returns the same
                ' QuestionnaireModel.
                Return ServiceLocator.Current.GetInstance(Of QuestionnaireModel)()
            End Get
        End Property

        Public ReadOnly Property QuestionTypeEnum() As IEnumerable(Of QuestionType)
            Get
                ' Enum.GetValues returns an untyped Array, which Cast turns into a typed sequence
                ' for binding.
                Return [Enum].GetValues(GetType(QuestionType)).Cast(Of QuestionType)()
            End Get
        End Property

        Public ReadOnly Property QuestionTypeList() As ArrayList


            Get

                Dim mArrlLst As New ArrayList()

                ' get names from enum
                Dim mArr = [Enum].GetValues(GetType(QuestionType))

                For Each enumKey As [Enum] In mArr
                    Dim value As String = enumKey.ToString()

                    ' FlatTextNumaric is left out by comparing its name as a string, so renaming
                    ' that member would bring it back into the list.
                    If value = "FlatTextNumaric" Then
                        Continue For
                    End If

                    ' The Description text serves as both the translation key and the fallback. A
                    ' member without one shows its enum name instead, so a member described as
                    ' "Yes/No" shows that text when no translation exists.
                    Dim mField As System.Reflection.FieldInfo = enumKey.[GetType]().GetField(enumKey.ToString())
                    Dim descriptionAttributes As Global.System.ComponentModel.DescriptionAttribute() = TryCast(mField.GetCustomAttributes(GetType(System.ComponentModel.DescriptionAttribute), False), Global.System.ComponentModel.DescriptionAttribute())
                    If descriptionAttributes.Length > 0 Then
                        value = TranslateHelper.Translate(descriptionAttributes(0).Description, LocalSettings.LANGUAGE, descriptionAttributes(0).Description) ' first one
                    Else
                        value = enumKey.ToString()
                    End If

                    ' The key is the enum value itself, so a bound SelectedValue yields a
                    ' QuestionType, not the display text.
                    mArrlLst.Add(New KeyValuePair(Of [Enum], String)(enumKey, value))

                Next

                Return mArrlLst

            End Get
        End Property

        Public ReadOnly Property AnsweritemstatusList() As ArrayList
            Get
                Dim mArrlLst As New ArrayList()
                Dim ans As New ObjectModel.ObservableCollection(Of String)
                ans = loadAnswerStatusList()

                For Each st In ans
                    Dim strTranslated As String = TranslateHelper.Translate(st)
                    ' The raw status string is the key and only the display text is translated, so
                    ' stored values stay language-independent.
                    mArrlLst.Add(New KeyValuePair(Of String, String)(st, strTranslated))
                Next

                Return mArrlLst
            End Get
        End Property


        Public Shared Function loadAnswerStatusList() As ObjectModel.ObservableCollection(Of String)

            ' Ordering by orderseq makes the list follow the table's configured sequence.
            Dim rs As ADODB.Recordset = execute_Query("SELECT * FROM  tbl_answeritemstatus order by orderseq")
            Dim datalist As ObjectModel.ObservableCollection(Of String) = DBToAnswerSurveyStatus(rs)

            If Not datalist Is Nothing Then
                Return datalist
            Else
                Return Nothing
            End If

        End Function

        ''' <summary>
        ''' A Nothing recordset gives an empty collection, and a DBNull status becomes an
        ''' empty-string entry. On an exception the message is shown and the rows read so far are
        ''' returned.
        ''' </summary>
        Public Shared Function DBToAnswerSurveyStatus(ByVal rs As ADODB.Recordset) As ObjectModel.ObservableCollection(Of String)

            Dim datalist As ObjectModel.ObservableCollection(Of String) = New ObjectModel.ObservableCollection(Of String)()
            Dim str As String = ""
            Try
                If Not rs Is Nothing Then
                    While (Not rs.EOF)
                        str = ""
                        If rs.Fields("answstatus").Value IsNot DBNull.Value Then
                            str = rs.Fields("answstatus").Value.ToString()
                        End If
                        ' The cursor advances before Add, but str already holds the current row's
                        ' value, so no row is skipped.
                        rs.MoveNext()
                        datalist.Add(str)
                    End While
                End If
            Catch ex As Exception
                MessageBox.Show(ex.Message)
            End Try
            Return datalist
        End Function

    End Class
End Namespace
