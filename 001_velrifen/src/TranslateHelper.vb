''' <summary>
''' Provides text translations
''' </summary>
Public Class TranslateHelper
    ''' <summary>
    ''' The constructor does nothing because every field and method is Shared, so all callers share
    ''' one language setting and one pair of dictionaries whether or not they create an instance.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Holds the language number that Translate(key) uses. Each call of the Integer overload
    ''' overwrites it, and so does setLanguage. It starts at 0, which matches neither dictionary
    ''' branch, so Translate(key) returns the key itself until a language of 1 or 2 has been set.
    ''' </summary>
    Private Shared intLanguage As Integer
    ''' <summary>
    ''' Maps keys to English text. It stays Nothing until Load runs on the first call of the Integer
    ''' overload, so read it only after isLoaded has become True.
    ''' </summary>
    Private Shared enDectionary As Dictionary(Of String, String)
    ''' <summary>
    ''' Maps keys to German text and is filled by Load together with the English dictionary. Its key
    ''' set differs from the English one, so some keys exist in only one language.
    ''' </summary>
    Private Shared deDectionary As Dictionary(Of String, String)

    ''' <summary>
    ''' Becomes True only as the last step of Load. If any Add throws first, the flag stays False
    ''' and the next Translate call rebuilds both dictionaries from the start.
    ''' </summary>
    Private Shared isLoaded As Boolean = False
    ''' <summary>
    ''' Translates the given key in the current language
    ''' </summary>
    ''' <param name="key">The key, which should be translated</param>
    ''' <returns>The translated text for the specified key</returns>
    Public Shared Function Translate(key As String) As String
        ' Goes straight to the Integer overload with the stored language and an empty default. The
        ' hard-coded Spanish and French cases and the database lookup are skipped, and an unknown
        ' key comes back unchanged.
        Return Translate(key, intLanguage, "")
    End Function

    ''' <summary>
    ''' Returns a translation from the hard-coded Spanish and French texts or from the database, or
    ''' Nothing if neither has one. The three-argument Translate treats Nothing as the signal to
    ''' fall back to the built-in dictionaries.
    ''' </summary>
    Private Shared Function TranslateISO(key As String, pLanguageIsoCode As String, defaultValue As String) As String
        ' Only the keys listed here have built-in Spanish ("ES") and French ("FR") texts. If the
        ' key matches but the code is anything else, such as "DE", the inner Select ends without a
        ' Return and control reaches the database lookup below.
        Select Case key
            Case TranslationConstants.QUWS_WINDOW_BUTTON_YES
                ' Example: QUWS_WINDOW_BUTTON_YES with "FR" returns "Oui" at once. With "DE" it
                ' falls through to dbtranslate, and if that gives Nothing the caller maps "DE" to
                ' 2 and returns "Ja" from the German dictionary.
                Select Case pLanguageIsoCode
                    Case "ES"
                        Return "Sí"
                    Case "FR"
                        Return "Oui"
                End Select
            Case TranslationConstants.QUWS_WINDOW_BUTTON_NO
                Select Case pLanguageIsoCode
                    Case "ES"
                        Return "No"
                    Case "FR"
                        Return "Non"
                End Select
            Case TranslationConstants.MENU_GC_QUESTION_ID
                Select Case pLanguageIsoCode
                    Case "ES"
                        Return "Pregunta No"
                    Case "FR"
                        Return "Question No."
                End Select
            ' This Case compares against literal text, unlike the cases around it, which use
            ' constants. Select Case runs only the first Case that matches, so if a later constant
            ' holds the same text, that later Case is never reached for this key.
            Case "PDF_NUMBER"
                Select Case pLanguageIsoCode
                    Case "ES"
                        Return "No."
                    Case "FR"
                        Return "No."
                End Select
            Case "PDF_QUESTION"
                Select Case pLanguageIsoCode
                    Case "ES"
                        Return "Pregunta"
                    Case "FR"
                        Return "Question"
                End Select
            Case "PDF_ANSWER"
                Select Case pLanguageIsoCode
                    Case "ES"
                        Return "Respuesta"
                    Case "FR"
                        Return "Répondre"
                End Select
            Case TranslationConstants.PDF_QUESTIONING_COMPANY
                Select Case pLanguageIsoCode
                    Case "ES"
                        Return "Empresa Preguntar"
                    Case "FR"
                        Return "Société Questionner"
                End Select
            Case TranslationConstants.PDF_ANSWERING_COMPANY
                Select Case pLanguageIsoCode
                    Case "ES"
                        Return "Empresa Contestar"
                    Case "FR"
                        Return "Société Répondre"
                End Select
            Case TranslationConstants.PDF_COMPANY
                Select Case pLanguageIsoCode
                    Case "ES"
                        Return "Empresa"
                    Case "FR"
                        Return "Société"
                End Select
            Case TranslationConstants.PDF_NAME
                Select Case pLanguageIsoCode
                    Case "ES"
                        Return "Nombre"
                    Case "FR"
                        Return "Nom"
                End Select
            Case TranslationConstants.PDF_EMAIL
                Select Case pLanguageIsoCode
                    Case "ES"
                        Return "Correo electrónico"
                    Case "FR"
                        Return "E-mail"
                End Select
            Case TranslationConstants.PDF_TELEPHONE
                Select Case pLanguageIsoCode
                    Case "ES"
                        Return "Número de teléfono"
                    Case "FR"
                        Return "Numéro de téléphone"
                End Select
            ' Gives the same Spanish and French texts as the literal "PDF_NUMBER" case above, so
            ' either branch returns "No." for those two codes.
            Case TranslationConstants.PDF_NUMBER
                Select Case pLanguageIsoCode
                    Case "ES"
                        Return "No."
                    Case "FR"
                        Return "No."
                End Select
            ' For Spanish and French this returns the same word as PDF_ANSWER. The English and
            ' German dictionaries give it a text of its own.
            Case TranslationConstants.PDF_MAILBUTTON
                Select Case pLanguageIsoCode
                    Case "ES"
                        Return "Respuesta"
                    Case "FR"
                        Return "Répondre"
                End Select
            Case TranslationConstants.MENU_GC_QUESTION_TEXT
                Select Case pLanguageIsoCode
                    Case "ES"
                        Return "Pregunta"
                    Case "FR"
                        Return "Question"
                End Select
            Case TranslationConstants.MENU_GC_BEHAVIOUR_TYPE
                Select Case pLanguageIsoCode
                    Case "ES"
                        Return "Tipo"
                    Case "FR"
                        Return "Type"
                End Select
            Case TranslationConstants.MENU_GC_ANSWER
                Select Case pLanguageIsoCode
                    Case "ES"
                        Return "Respuesta"
                    Case "FR"
                        Return "Répondre"
                End Select
        End Select
        ' Every key without a built-in text for this code ends up here, including listed keys
        ' asked for in a language other than ES or FR. When there is no database connection,
        ' dbtranslate returns Nothing.
        Dim value As String = dbtranslate(key, pLanguageIsoCode)
        ' Only Nothing counts as "no translation". An empty string returned by the lookup is not
        ' Nothing, so it would be returned as the translation and the dictionaries would not be
        ' consulted.
        If Not IsNothing(value) Then
            Return value
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Translate a given key in a given language
    ''' </summary>
    ''' <param name="pKey">The key to translate</param>
    ''' <param name="pLanguageIsoCode">The target language</param>
    ''' <returns>The translated value for the given key</returns>
    Public Shared Function Translate(pKey As String, pLanguageIsoCode As String) As String
        ' Passes an empty default, so in the dictionary stage an untranslated key is returned as
        ' the key text itself.
        Return Translate(pKey, pLanguageIsoCode, "")
    End Function

    ''' <summary>
    ''' Lookups run in a fixed order: the hard-coded Spanish and French texts, then the database,
    ''' then the English or German dictionary. A database row for "de" or "en" therefore wins over
    ''' the built-in dictionary text for the same key.
    ''' </summary>
    Public Shared Function Translate(key As String, pLanguageIsoCode As String, defaultValue As String) As String
        ' A non-Nothing result returns here before the code is mapped to a number, so the stored
        ' language in intLanguage stays unchanged on this path. pLanguageIsoCode must not be
        ' Nothing when a database connection exists, because dbtranslate calls ToLower on it.
        Dim value As String = TranslateISO(key, pLanguageIsoCode, defaultValue)
        If Not IsNothing(value) Then
            Return value
        End If

        Dim language As Integer
        ' Accepts both the ISO codes and the numbers written as text, so "2" and "DE" both select
        ' German. Only these four exact spellings are listed.
        Select Case pLanguageIsoCode
            Case "2"
                language = 2
            Case "1"
                language = 1
            Case "DE"
                language = 2
            Case "EN"
                language = 1

            ' Any other code, including "ES" or "FR" for keys without a built-in text and a code
            ' of Nothing, falls back to English. Example: MENU_BUTTON_EXIT with "FR" and no
            ' database connection gets Nothing from TranslateISO, maps to 1 here and returns
            ' "Exit".
            Case Else
                language = 1
        End Select

        ' The Integer overload also stores this number in intLanguage. After a successful call
        ' with "DE", later calls of Translate(key) therefore also return German.
        Return Translate(key, language, defaultValue)
    End Function

    ''' <summary>
    ''' Does the dictionary stage. The result starts as the default text, or the key when the
    ''' default is empty, and is replaced only when the chosen dictionary holds the key.
    ''' </summary>
    Public Shared Function Translate(key As String, language As Integer, defaultValue As String) As String

        ' The dictionaries are built lazily on the first call of this overload. setLanguage does
        ' not trigger the build, but every Translate path that reaches the dictionaries passes
        ' through here.
        If isLoaded = False Then
            Load()
        End If

        ' This side effect means an explicit language passed by one caller changes what every
        ' later Translate(key) call returns.
        intLanguage = language

        Dim result As String

        ' In Visual Basic, comparing Nothing with "" using <> gives False, so a default of Nothing
        ' behaves like an empty default and the key becomes the fallback.
        If defaultValue <> "" Then
            result = defaultValue
        Else

            result = key

        End If

        ' There is no fallback from one dictionary to the other. For example, COMPUTER_ID is added
        ' only to the English dictionary, so Translate(COMPUTER_ID, 2, "") returns the key itself
        ' rather than "Computer ID". A language other than 1 or 2 skips both branches and returns
        ' the default or the key.
        If language = 1 Then
            Dim value As String = String.Empty
            ' TryGetValue overwrites value only when it returns True, so the String.Empty start
            ' value never reaches the result.
            If enDectionary.TryGetValue(key, value) Then
                result = value
            End If

        ElseIf language = 2 Then
            Dim value As String = String.Empty
            If deDectionary.TryGetValue(key, value) Then
                result = value
            End If
        End If

        ' The result is never Nothing unless both the default and the key were Nothing.
        Return result
    End Function

    ''' <summary>
    ''' Builds both dictionaries in full each time it runs. Dictionary.Add throws ArgumentException
    ''' on a duplicate key, so each key may be added only once per dictionary, and an exception
    ''' leaves isLoaded False.
    ''' </summary>
    Private Shared Sub Load()
        ' Creating a new instance discards anything left in the English dictionary by an earlier
        ' run that failed partway.
        enDectionary = New Dictionary(Of String, String)()

        ' Some entries use the English sentence itself as the key and map it to itself. A caller
        ' can pass the sentence unchanged, get it back for English and get the German text added
        ' below for language 2.
        enDectionary.Add("Activation file {0} not valid!", "Activation file {0} not valid!")
        enDectionary.Add("This Config File is changing your configuration! Do you want to proceed?", "This Config File is changing your configuration! Do you want to proceed?")

        'TranslationText
        '   Key of Translate the text
        enDectionary.Add(TranslationConstants.DB_OPTIONS, "Database options")
        enDectionary.Add(TranslationConstants.HELP_MENU, "Show help")
        enDectionary.Add(TranslationConstants.MENU_BUTTON_ABOUT, "Info")
        enDectionary.Add(TranslationConstants.SAVE_ANSWER_QUESTION, "Do you want to save answers?")
        enDectionary.Add(TranslationConstants.MENU_BUTTON_FILE, "File")
        enDectionary.Add(TranslationConstants.REQUST_LK, "Request license key")
        enDectionary.Add(TranslationConstants.HELP, "?")
        enDectionary.Add(TranslationConstants.TXT_ButtonCustReq, "Request License Key")
        enDectionary.Add(TranslationConstants.MAINTAINPARTNER_MENU, "Maintain partners")
        enDectionary.Add(TranslationConstants.Survey_MENU, "Survey Management")
        enDectionary.Add(TranslationConstants.DISPLAYQUESTION_MENU, "Display questions")
        enDectionary.Add(TranslationConstants.DISPLAYDETALS_MENU, "Questionnaire Header Data")
        enDectionary.Add(TranslationConstants.IMPORT_MENU, "Import answer files [*.PDF / *.QQA]")
        enDectionary.Add(TranslationConstants.MANAGESURVEY_MENU, "Manage surveys")
        ' The {0} and {1} placeholders are for String.Format with two arguments. The German text
        ' keeps both placeholders in the same order of meaning.
        enDectionary.Add(TranslationConstants.QC_VERSIONWARNING, "Velrifen File Format {0} not fully supported by this Velrifen Version: {1} . Please update.")
        enDectionary.Add(TranslationConstants.WARNING_CHANGE_LANG, "You cannot change the questionnaire language since one or more questions are already populated. Do you want to create a new questionnaire as a copy? The current version will be sved automatically to the DB")

        'MainWindows
        enDectionary.Add(TranslationConstants.MENU_BUTTON_NEW_QUESTIONNAIR, "New questionnaire")
        enDectionary.Add(TranslationConstants.MENU_BUTTON_OPEN_QUESTIONNAIR, "Open questionnaire")
        enDectionary.Add(TranslationConstants.MENU_BUTTON_SAVE_QUESTIONNAIR, "Save questionnaire to file")
        enDectionary.Add(TranslationConstants.MENU_BUTTON_SAVE_ANSWERS, "Save answers")
        enDectionary.Add(TranslationConstants.MENU_SAVEA_OUTLOOK, "Save answers and send file per E-Mail")
        enDectionary.Add(TranslationConstants.MENU_SAVEQ_OUTLOOK, "Save questionnaire and send file per E-Mail")
        enDectionary.Add(TranslationConstants.MENU_SAVE_DATABASE, "Save questionnaire into database")
        enDectionary.Add(TranslationConstants.MENU_SAVE_DATABASE_QQ, "Save questionnaire without answers into database (QQ)")
        enDectionary.Add(TranslationConstants.MENU_BUTTON_PRINT, "Print")
        enDectionary.Add(TranslationConstants.MENU_BUTTON_EXIT, "Exit")
        enDectionary.Add(TranslationConstants.MENU_BUTTON_ACTIVATION, "Activation")
        enDectionary.Add(TranslationConstants.LABEL_COMPANY, "Company")
        enDectionary.Add(TranslationConstants.LABEL_TITEL, "Titel")
        enDectionary.Add(TranslationConstants.LABEL_OPEN, "Open")
        enDectionary.Add(TranslationConstants.LABEL_OPEN_FOR, "Open for")
        ' Together with the next key, this holds one phrase split in two ("Adopt" + "answers").
        ' The German entries put a different word in each half ("Antworten" + "übernehmen") so
        ' that both languages read correctly when the halves are shown in the same order.
        enDectionary.Add(TranslationConstants.LABEL_ADOPT_ANSWER_FROM, "Adopt")
        enDectionary.Add(TranslationConstants.LABEL_EXISTING_QUESTIONNAIRES, "answers")
        enDectionary.Add(TranslationConstants.HELP_LANGUAGE, "Language to display menu text")
        enDectionary.Add(TranslationConstants.MENU_BUTTON_LANGUAGE, "Language")
        enDectionary.Add(TranslationConstants.MENU_BUTTON_ENGLISH, "English")
        enDectionary.Add(TranslationConstants.MENU_BUTTON_GERMAN, "German")
        enDectionary.Add(TranslationConstants.MENU_BUTTON_HELP, "?")
        ' These four grid-header keys also have Spanish and French texts in TranslateISO. The
        ' dictionary entries here are reached only for other language codes or through the Integer
        ' overloads.
        enDectionary.Add(TranslationConstants.MENU_GC_QUESTION_ID, "Question No.")
        enDectionary.Add(TranslationConstants.MENU_GC_QUESTION_TEXT, "Question")
        enDectionary.Add(TranslationConstants.MENU_GC_BEHAVIOUR_TYPE, "Type")
        enDectionary.Add(TranslationConstants.MENU_GC_ANSWER, "Answer")

        enDectionary.Add(TranslationConstants.REQUESTTESTACCOUNT, "Request test account")

        'AboutWindow
        enDectionary.Add(TranslationConstants.ABOUT_WINDOW_TITLE, "About")
        ' {0} is filled by the caller through String.Format. Both languages keep the same format.
        enDectionary.Add(TranslationConstants.ABOUT_VERSION, "Version {0}")
        enDectionary.Add(TranslationConstants.EXPIRES_ON, "Valid until: ")

        'Questionmain
        enDectionary.Add(TranslationConstants.TXT_EDIT, "Edit")
        enDectionary.Add(TranslationConstants.TXT_ANSWER, "Answers")
        enDectionary.Add(TranslationConstants.TXT_QUES_SAVE_MSG, "Save changes in the current document?")
        enDectionary.Add(TranslationConstants.TXT_QUES_SAVE_TITLE, "Save changes?")
        ' The trailing line break means text appended by the caller starts on a new line. The
        ' German entry ends the same way.
        enDectionary.Add(TranslationConstants.TXT_ERROR_SAVE_MESSAGE, "Saving not possible, please check error " & vbCrLf)
        enDectionary.Add(TranslationConstants.TXT_ERROR_SAVE_TITLE, "Error")
        enDectionary.Add(TranslationConstants.TXT_ANSWER_QUESTIONNIRE, "Answer questionnaire")
        enDectionary.Add(TranslationConstants.TXT_ANSWERED_QUESTIONNIRE, "Answered questions")
        enDectionary.Add(TranslationConstants.TXT_EDIT_QUESTIONNIRE, "Edit questionnaire")
        enDectionary.Add(TranslationConstants.TXT_ERROR_LOAD_FILE, "Loading file not possible!")

        'QuWarningBox
        enDectionary.Add(TranslationConstants.QUWS_WINDOW_TITLE, "Question")
        enDectionary.Add(TranslationConstants.QUWS_WINDOW_TEXT_LINE_ONE, "This change will create a new ID and request a new answer!")
        enDectionary.Add(TranslationConstants.QUWS_WINDOW_TEXT_LINE_TWO, "Continue to change?")
        enDectionary.Add(TranslationConstants.QUWS_WINDOW_CHK_REMEMBER_CHOICE, "Save my choice and don't ask again.")
        ' Yes and No also appear in TranslateISO for Spanish and French, so these entries serve
        ' English when asked for by code or by number.
        enDectionary.Add(TranslationConstants.QUWS_WINDOW_BUTTON_YES, "Yes")
        enDectionary.Add(TranslationConstants.QUWS_WINDOW_BUTTON_NO, "No")

        enDectionary.Add(TranslationConstants.TXT_PLZ_REGISTER, "Please register to activate full functionallity.")
        enDectionary.Add(TranslationConstants.COMBO_TEXT, "Text")
        enDectionary.Add(TranslationConstants.COMBO_NUMERIC, "Numeric")
        enDectionary.Add(TranslationConstants.YES_NO, "Yes/No")
        enDectionary.Add(TranslationConstants.COMBO_SINGLE_CHOICE, "Single choice")
        enDectionary.Add(TranslationConstants.COMBO_DATE, "Date")
        enDectionary.Add(TranslationConstants.COMBO_MULTICHOICE, "Multiple Choice")
        enDectionary.Add(TranslationConstants.CHAPTER, "Chapter")
        enDectionary.Add(TranslationConstants.ENUMERATION, "Context Chapter")
        enDectionary.Add(TranslationConstants.INFOTEXT, "Info text")

        ' settings menu
        enDectionary.Add(TranslationConstants.HELP_UPDATETEMPLATES, "Templates can be automatically downloaded when starting Velrifen, which may take some seconds.")
        enDectionary.Add(TranslationConstants.MENU_BUTTON_UPDATETEMPLATES, "update automatically when starting Velrifen")

        enDectionary.Add(TranslationConstants.PLS_MAINTAIN_NAME, "Please maintain the company name & your name")
        enDectionary.Add(TranslationConstants.FILE_NOT_SAVED, "The file was not saved!")

        enDectionary.Add(TranslationConstants.SAVEQUESTIONNAIRE_MENU, "Save questionnaire")

        'config
        enDectionary.Add(TranslationConstants.MENU_BUTTON_SETTINGS2, "Settings")
        enDectionary.Add(TranslationConstants.HELP_COMPANY, "Address data which will be used as a reference in your questionaires")
        enDectionary.Add(TranslationConstants.COMPANY, "Company")
        enDectionary.Add(TranslationConstants.ADDRESS_STREET, "Street and no.")
        enDectionary.Add(TranslationConstants.POSTCODE_CITY, "Post code and city")
        enDectionary.Add(TranslationConstants.CONUTRY, "Country")
        enDectionary.Add(TranslationConstants.NAME, "Name")
        enDectionary.Add(TranslationConstants.EMAIL, "Email")
        enDectionary.Add(TranslationConstants.TELEPHONE, "Telephone")
        enDectionary.Add(TranslationConstants.COLOR_STATUS, "Color status")
        enDectionary.Add(TranslationConstants.HELP_COLOR_STATUS, "Mark answered and open questions in different colors")


        'quco
        enDectionary.Add(TranslationConstants.BTNLEVELDOWN, "Level down numbering")
        enDectionary.Add(TranslationConstants.BTNLEVELUP, "Level up numbering")
        enDectionary.Add(TranslationConstants.BTNRENMUBRING, "Renumber")
        enDectionary.Add(TranslationConstants.BTNQUESTIONDETAILS, "Question details")
        enDectionary.Add(TranslationConstants.BTNLOADANSERSFROMFILE, "Load answers from file")
        enDectionary.Add(TranslationConstants.BTNSELECTANSWERSFROMDB, "Load answers from DB")
        enDectionary.Add(TranslationConstants.BTNLOADANSWERSFROMARCHIVE, "Load answers from archive")
        enDectionary.Add(TranslationConstants.BTNLOADNEWESTANSWERSFROMARCHIVE, "Load latest answers from archive")
        enDectionary.Add(TranslationConstants.BTNINSERTABOVE, "Insert above")
        enDectionary.Add(TranslationConstants.BTNINSERTBLOW, "Insert below")
        enDectionary.Add(TranslationConstants.BTNDELETE, "Delete")
        enDectionary.Add(TranslationConstants.BTNLOADQUESTIONSFROMFILE, "Insert from file")

        '****HELP Bubbles
        enDectionary.Add(TranslationConstants.HELP_BROWSERTYPE, "Select the browser to display help text etc. " & vbCr & "'External' is your standard web browser.")

        'quess
        enDectionary.Add(TranslationConstants.TEXT_SAVEYOUR, "Save your")
        ' Second half of a split phrase ("Save your" + "answers"). In German the halves become
        ' "Antworten" + "speichern", so the verb moves to the second key.
        enDectionary.Add(TranslationConstants.TEXT_ANSWERS, "answers")

        enDectionary.Add(TranslationConstants.TXT_ENABL_DB, "Please enable DB management")
        enDectionary.Add(TranslationConstants.TXT_SOME_Q, "some questions found in DB with different text so they were updated")
        enDectionary.Add(TranslationConstants.TXT_SAVED, "Entries saved in Database for ")
        enDectionary.Add(TranslationConstants.DB_NOT_ENABL, "DB management not enabled")

        enDectionary.Add(TranslationConstants.BUTTON_EXPERT_SETTINGS, "Additional Settings")

        enDectionary.Add(TranslationConstants.ANSWERING_COMPANY, "Answering Company")
        enDectionary.Add(TranslationConstants.QUESTIONING_COMPANY, "Questioning Company")
        'downloadTemplates
        enDectionary.Add(TranslationConstants.DOWNLOADTEMPLATES_MENU, "Download templates")
        enDectionary.Add(TranslationConstants.STARTER_NOT_FOUND_DOWNLOAD, "Starter not found. Download now?")
        enDectionary.Add(TranslationConstants.STARTER_NOT_FOUND, "Starter not found.")
        enDectionary.Add(TranslationConstants.ERROR_DOWNLOADING_STARTER, "Error downloading starter.")
        enDectionary.Add(TranslationConstants.DOWNLOAD_ERROR, "Download error.")
        enDectionary.Add(TranslationConstants.UPDATE_FAILED, "Update failed!")
        enDectionary.Add(TranslationConstants.TYPE_FILTER, "type to filter . . .")
        enDectionary.Add(TranslationConstants.TYPE_TEXT, "Type:")
        enDectionary.Add(TranslationConstants.QUESTIONNAIRE_TEXT, "Questionniares")
        enDectionary.Add(TranslationConstants.QQ_FILES, "QQ files")
        enDectionary.Add(TranslationConstants.ANSWERS, "Answers")
        enDectionary.Add(TranslationConstants.QQA_FILES, "QQA answer files")


        ' Lower-case labels used for choose, cancel and continue. The German entries below are
        ' capitalised.
        enDectionary.Add(TranslationConstants.CHOOSE, "choose")
        enDectionary.Add(TranslationConstants.CANCEL, "cancel")
        enDectionary.Add(TranslationConstants.XCONTINUE, "continue")

        enDectionary.Add(TranslationConstants.ALL_SUPPORTED_FILES, "All supported files")
        'AutoUpdater
        enDectionary.Add(TranslationConstants.UPDATE_AVAILABLE, "Update available")
        enDectionary.Add(TranslationConstants.UPDATE_AVAILABLE_LONGTEXT, "An update is available. Do you want to download it now?")

        'MessageBox
        enDectionary.Add(TranslationConstants.QCMSGMESSAGE, "Velrifen Message")
        enDectionary.Add(TranslationConstants.QCMSGALARM, "Velrifen Alarm")
        enDectionary.Add(TranslationConstants.QCMSGERROR, "Velrifen Error")
        enDectionary.Add(TranslationConstants.QCMSGWARN, "Velrifen Warning")

        'Ribbons Details
        enDectionary.Add(TranslationConstants.TEXT_DATE, "Date")
        enDectionary.Add(TranslationConstants.HELPF1, "Help (F1)")
        enDectionary.Add(TranslationConstants.TOOLTIP_MAINWINDOW_LANGUAGEBUTTON, "Selection for the questionnaires language.")
        enDectionary.Add(TranslationConstants.TOOLTIP_MAINWINDOW_ANSWEREDIT, "Switch between operation modes. Questions and possible answers could be edited or questions could be answered.")
        enDectionary.Add(TranslationConstants.TOOLTIP_MAINWINDOW_ADOPTANSWERS, "Already given answers of general-questionnaires could be automatically answered.")
        enDectionary.Add(TranslationConstants.TOOLTIP_MAINWINDOW_SAVE_ANSWERS, "Answered will be saved for automatically answering of general-questions.")
        enDectionary.Add(TranslationConstants.TOOLTIP_MAINWINDOW_SAVE_QUESTIONNAIRE, "Questionnaire will be saved as Velrifen- or PDF-File to be manually sent.")
        enDectionary.Add(TranslationConstants.TOOLTIP_MAINWINDOW_MAIL_QUESTIONNAIRE, "Questionnaire will be saved as PDF-File and attached to an Email.")
        enDectionary.Add(TranslationConstants.TOOLTIP_MAINWINDOW_DATABASE_QUESTIONNAIRE, "Questionnaire will be saved into the offline database to be used later.")

        enDectionary.Add(TranslationConstants.TOOLTIP_CONFIGFORM_LBL_ADDRESS_HLP, "Address data which will be sent in your questionnaires")
        ' The tooltip keys here have matching sentence keys further down whose English text is the
        ' same. A lookup by either the constant or the sentence gets the same German text.
        enDectionary.Add(TranslationConstants.TOOLTIP_CONFIGFORM_LBL_AUTO_UPDATE, "Automatically checks every 14 days if there are updates available")
        enDectionary.Add(TranslationConstants.TOOLTIP_CONFIGFORM_LABELTOOLTIP, "Show helpful tooltips")
        enDectionary.Add(TranslationConstants.TOOLTIP_CONFIGFORM_AUTOSAVEDESCRIPTION, "Autosaves Questionnaires (changing this requires a restart of velrifen)")

        'PDF stamper
        enDectionary.Add(TranslationConstants.PDF_QUESTIONING_COMPANY, "Questioning Company")
        ' The PDF labels also have Spanish and French texts in TranslateISO. For German, the
        ' questioning and answering company labels are worded differently from the English ones.
        enDectionary.Add(TranslationConstants.PDF_ANSWERING_COMPANY, "Answering Company")
        enDectionary.Add(TranslationConstants.PDF_COMPANY, "Company")
        enDectionary.Add(TranslationConstants.PDF_NAME, "Name")
        enDectionary.Add(TranslationConstants.PDF_EMAIL, "Email")
        enDectionary.Add(TranslationConstants.PDF_TELEPHONE, "Tel.")
        ' In German this label becomes "Nr.". Spanish and French get "No." from TranslateISO
        ' before this dictionary is consulted.
        enDectionary.Add(TranslationConstants.PDF_NUMBER, "No.")
        enDectionary.Add(TranslationConstants.PDF_QUESTION, "Question")
        enDectionary.Add(TranslationConstants.PDF_ANSWER, "Answer")
        enDectionary.Add(TranslationConstants.PDF_MAILBUTTON, "Return to sender")
        ' A literal sentence key like the ones at the top. Its German text is added near the end
        ' of the German section.
        enDectionary.Add("Update of the database of questions. Do you want to proceed?", "Update of the database of questions. Do you want to proceed?")
        enDectionary.Add("Database Update", "Database Update")


        ''
        ''  DeTranslationSet
        ''   DE - TranslationText
        ''
        deDectionary = New Dictionary(Of String, String)()
        ' The German dictionary is filled in a different order from the English one. Lookups do
        ' not depend on insertion order, so entries can be moved freely as long as no key is added
        ' twice.
        deDectionary.Add("Activation file {0} not valid!", "Aktivierungs-Datei {0} ist ungültig!")
        deDectionary.Add("This Config File is changing your configuration! Do you want to proceed?", "Durch diese Aktivierungs-Datei wird die Konfiguration geändert! Möchten Sie fortfahren?")
        deDectionary.Add(TranslationConstants.DOWNLOADTEMPLATES_MENU, "Fragebogenkatalog aktualisieren")
        deDectionary.Add(TranslationConstants.HELP_MENU, "Anzeige der Hilfe")
        deDectionary.Add(TranslationConstants.MENU_BUTTON_ABOUT, "Info")

        deDectionary.Add(TranslationConstants.EXPIRES_ON, "Gültig bis: ")

        deDectionary.Add(TranslationConstants.MENU_BUTTON_FILE, "Datei")
        deDectionary.Add(TranslationConstants.TXT_ButtonCustReq, "Lizenzschlüssel anfordern")
        deDectionary.Add(TranslationConstants.SAVEQUESTIONNAIRE_MENU, "Fragebogen speichern")

        deDectionary.Add(TranslationConstants.MENU_BUTTON_NEW_QUESTIONNAIR, "Neuer Fragebogen")
        deDectionary.Add(TranslationConstants.MENU_BUTTON_OPEN_QUESTIONNAIR, "Fragebogen-Datei öffnen")
        deDectionary.Add(TranslationConstants.MENU_SAVEA_OUTLOOK, "Antworten speichern und Datei per E-Mail versenden")
        deDectionary.Add(TranslationConstants.MENU_SAVEQ_OUTLOOK, "In Datei und via E-Mail versenden")
        deDectionary.Add(TranslationConstants.MENU_SAVE_DATABASE, "In Datenbank")
        deDectionary.Add(TranslationConstants.MENU_SAVE_DATABASE_QQ, "In Datenbank ohne Antworten (QQ)")
        deDectionary.Add(TranslationConstants.MENU_BUTTON_SAVE_QUESTIONNAIR, "In Datei")
        deDectionary.Add(TranslationConstants.MENU_BUTTON_SAVE_ANSWERS, "Antworten sichern")
        deDectionary.Add(TranslationConstants.MENU_BUTTON_PRINT, "Drucken")
        deDectionary.Add(TranslationConstants.MENU_BUTTON_EXIT, "Beenden")
        deDectionary.Add(TranslationConstants.MENU_BUTTON_ACTIVATION, "Aktivierung")
        deDectionary.Add(TranslationConstants.MENU_BUTTON_HELP, "?")
        deDectionary.Add(TranslationConstants.BUTTON_EXPERT_SETTINGS, "Erweiterte Einstellungen")

        deDectionary.Add(TranslationConstants.DB_OPTIONS, "Datenbank Optionen")

        deDectionary.Add(TranslationConstants.TXT_SOME_Q, "Für einige Fragen wurde der abweichende Text geringfügig angepaßt")
        ' Like its English counterpart, this text ends with a space so that the caller can append
        ' the target name directly.
        deDectionary.Add(TranslationConstants.TXT_SAVED, "Einträge in wurden in Datenbank gesichert für ")
        deDectionary.Add(TranslationConstants.DB_NOT_ENABL, "Datenbank (DB) nicht aktiviert ")

        deDectionary.Add(TranslationConstants.HELP_LANGUAGE, "Anzeige-Sprache für Menü-Texte")
        deDectionary.Add(TranslationConstants.REQUST_LK, "Lizenzschlüssel anfordern")
        deDectionary.Add(TranslationConstants.HELP, "?")

        deDectionary.Add(TranslationConstants.LABEL_COMPANY, "Firma")
        deDectionary.Add(TranslationConstants.LABEL_TITEL, "Titel")
        deDectionary.Add(TranslationConstants.LABEL_OPEN, "Öffnen")
        deDectionary.Add(TranslationConstants.LABEL_OPEN_FOR, "Öffnen für")
        deDectionary.Add(TranslationConstants.MAINTAINPARTNER_MENU, "Partner verwalten")
        deDectionary.Add(TranslationConstants.Survey_MENU, "Umfrageverwaltung")

        deDectionary.Add(TranslationConstants.DISPLAYQUESTION_MENU, "Fragen anzeigen")
        deDectionary.Add(TranslationConstants.DISPLAYDETALS_MENU, "Questionnaire-Kopfdaten")
        deDectionary.Add(TranslationConstants.IMPORT_MENU, "Antworten importieren [*.PDF / *.QQA]")
        deDectionary.Add(TranslationConstants.MANAGESURVEY_MENU, "Umfragen verwalten")
        deDectionary.Add(TranslationConstants.QC_VERSIONWARNING, "Velrifen-Datei-Format {0} wird durch diese Velrifen-Version: {1} nicht vollständig unterstützt. Bitte Update durchführen.")

        deDectionary.Add(TranslationConstants.HELP_COMPANY, "Die Adresse, die als Referenz im Fragebogen angegeben wird")
        deDectionary.Add(TranslationConstants.COMPANY, "Firma")
        deDectionary.Add(TranslationConstants.ADDRESS_STREET, "Straße / Haus-Nr.")
        deDectionary.Add(TranslationConstants.POSTCODE_CITY, "PLZ und Ort")
        deDectionary.Add(TranslationConstants.CONUTRY, "Staat")
        deDectionary.Add(TranslationConstants.NAME, "Name")
        deDectionary.Add(TranslationConstants.EMAIL, "Email")
        deDectionary.Add(TranslationConstants.TELEPHONE, "Telefon")

        deDectionary.Add(TranslationConstants.SAVE_ANSWER_QUESTION, "Möchten Sie die Antworten speichern?")
        deDectionary.Add(TranslationConstants.WARNING_CHANGE_LANG, "Sie können die Sprache des Fragebogens nicht ändern, da bereits Fragen dem Bogen zugeordnet sind. Möchten Sie einen neune Fragebogen als Kopie anlegen? Die aktuelle Version wird automatisch in der Datenbank gespeichert")

        ' These two entries swap the word order of the English pair, so that "Antworten" +
        ' "übernehmen" reads correctly when shown in the same order as "Adopt" + "answers".
        deDectionary.Add(TranslationConstants.LABEL_ADOPT_ANSWER_FROM, "Antworten")
        deDectionary.Add(TranslationConstants.LABEL_EXISTING_QUESTIONNAIRES, "übernehmen")

        deDectionary.Add(TranslationConstants.MENU_BUTTON_LANGUAGE, "Sprache")
        deDectionary.Add(TranslationConstants.MENU_BUTTON_ENGLISH, "Englisch")
        deDectionary.Add(TranslationConstants.MENU_BUTTON_GERMAN, "Deutsch")

        deDectionary.Add(TranslationConstants.MENU_GC_QUESTION_ID, "Frage Nr.")
        deDectionary.Add(TranslationConstants.MENU_GC_QUESTION_TEXT, "Frage")
        deDectionary.Add(TranslationConstants.MENU_GC_BEHAVIOUR_TYPE, "Typ")
        deDectionary.Add(TranslationConstants.MENU_GC_ANSWER, "Antwort")

        deDectionary.Add(TranslationConstants.ABOUT_WINDOW_TITLE, "Info")
        deDectionary.Add(TranslationConstants.ABOUT_VERSION, "Version {0}")

        deDectionary.Add(TranslationConstants.TXT_EDIT, "Editieren")
        deDectionary.Add(TranslationConstants.TXT_ANSWER, "Antworten")
        deDectionary.Add(TranslationConstants.TXT_QUES_SAVE_MSG, "Änderungen im aktuellen Dokument sichern?")
        deDectionary.Add(TranslationConstants.TXT_QUES_SAVE_TITLE, "Änderungen sichern?")
        deDectionary.Add(TranslationConstants.TXT_ERROR_SAVE_MESSAGE, "Speichern nicht möglich, bitte Meldung prüfen" & vbCrLf)
        deDectionary.Add(TranslationConstants.TXT_ERROR_SAVE_TITLE, "Fehler")
        deDectionary.Add(TranslationConstants.TXT_ANSWER_QUESTIONNIRE, "Fragebogen beantworten")
        deDectionary.Add(TranslationConstants.TXT_ANSWERED_QUESTIONNIRE, "Beantwortete Fragen")
        deDectionary.Add(TranslationConstants.TXT_EDIT_QUESTIONNIRE, "Fragebogen bearbeiten")
        deDectionary.Add(TranslationConstants.TXT_ERROR_LOAD_FILE, "Öffnen nicht möglich")
        deDectionary.Add(TranslationConstants.QUWS_WINDOW_TITLE, "Frage")
        deDectionary.Add(TranslationConstants.QUWS_WINDOW_TEXT_LINE_ONE, "Diese Änderung erfordert eine neue ID und Antwort!")
        deDectionary.Add(TranslationConstants.QUWS_WINDOW_TEXT_LINE_TWO, "Änderungen fortsetzen?")
        deDectionary.Add(TranslationConstants.QUWS_WINDOW_CHK_REMEMBER_CHOICE, "Meine Auswahl speichern und nicht erneut nachfragen.")
        deDectionary.Add(TranslationConstants.QUWS_WINDOW_BUTTON_YES, "Ja")
        deDectionary.Add(TranslationConstants.QUWS_WINDOW_BUTTON_NO, "Nein")
        deDectionary.Add(TranslationConstants.TXT_PLZ_REGISTER, "Bitte registrieren um alle Funktionen nutzen zu können.")

        deDectionary.Add(TranslationConstants.COMBO_TEXT, "Text")
        deDectionary.Add(TranslationConstants.COMBO_NUMERIC, "Numerisch")
        deDectionary.Add(TranslationConstants.YES_NO, "Ja/Nein")
        deDectionary.Add(TranslationConstants.COMBO_SINGLE_CHOICE, "Single choice")
        deDectionary.Add(TranslationConstants.COMBO_DATE, "Datum")
        deDectionary.Add(TranslationConstants.COMBO_MULTICHOICE, "Multiple Choice")
        deDectionary.Add(TranslationConstants.CHAPTER, "Kapitel")
        deDectionary.Add(TranslationConstants.ENUMERATION, "Kontext-Kapitel")
        deDectionary.Add(TranslationConstants.INFOTEXT, "Info-Text")

        ' MENU_BUTTON_SETTINGS and the browser-type and export/import keys that follow are added
        ' only to the German dictionary. An English lookup of them returns the default or the key
        ' text.
        deDectionary.Add(TranslationConstants.MENU_BUTTON_SETTINGS, "Optionen")
        deDectionary.Add(TranslationConstants.MENU_BUTTON_SETTINGS2, "Einstellungen")
        deDectionary.Add(TranslationConstants.HELP_BROWSERTYPE, "Wählen Sie den Browser zur Darstellung von Hilfetexten etc. 'External' ist der Standard Webbrowser.")
        deDectionary.Add(TranslationConstants.MENU_BUTTON_BROWSERTYPE, "Browser-Typ")
        deDectionary.Add(TranslationConstants.MENU_BUTTON_INTERNALBT, "intern")
        deDectionary.Add(TranslationConstants.MENU_BUTTON_EXTERNALBT, "extern")

        deDectionary.Add(TranslationConstants.MENU_BUTTON_UPDATETEMPLATES, "autom. aktualisieren bei Velrifen-Start")
        deDectionary.Add(TranslationConstants.HELP_UPDATETEMPLATES, "Neue Musterfragebögen können beim Start automatisch heruntergeladen werden. Das Herunterladen kann einige Sekunden dauern.")
        deDectionary.Add(TranslationConstants.MENU_BUTTON_EXPORTIMPORT, "Export/Import")
        deDectionary.Add(TranslationConstants.MENU_BUTTON_EXPORT, "Export")
        deDectionary.Add(TranslationConstants.MENU_BUTTON_IMPORT, "Import")

        deDectionary.Add(TranslationConstants.PLS_MAINTAIN_NAME, "Bitte geben Sie Ihren Firmen- und eigenen Namen ein")
        deDectionary.Add(TranslationConstants.FILE_NOT_SAVED, "Die Datei wurde nicht gesichert!")

        ' quco
        deDectionary.Add(TranslationConstants.COLOR_STATUS, "Status Farbe")
        deDectionary.Add(TranslationConstants.BTNLEVELDOWN, "Ebene tiefer nummerieren")
        deDectionary.Add(TranslationConstants.BTNLEVELUP, "Ebene höher nummerieren")
        deDectionary.Add(TranslationConstants.BTNRENMUBRING, "Neunummerierung")
        deDectionary.Add(TranslationConstants.BTNINSERTABOVE, "Neue Fragenzeile darüber einfügen")
        deDectionary.Add(TranslationConstants.BTNINSERTBLOW, "Neue Fragenzeile darunter einfügen")
        deDectionary.Add(TranslationConstants.BTNDELETE, "Löschen")
        deDectionary.Add(TranslationConstants.BTNLOADQUESTIONSFROMFILE, "Anfügen aus Datei")
        deDectionary.Add(TranslationConstants.BTNQUESTIONDETAILS, "Details zur Frage")
        deDectionary.Add(TranslationConstants.BTNLOADANSERSFROMFILE, "Antworten aus Datei laden")
        deDectionary.Add(TranslationConstants.BTNSELECTANSWERSFROMDB, "Antworten aus Datenbank laden")
        deDectionary.Add(TranslationConstants.BTNLOADANSWERSFROMARCHIVE, "Antworten aus Archiv laden")
        deDectionary.Add(TranslationConstants.BTNLOADNEWESTANSWERSFROMARCHIVE, "Neueste Antworten aus Archiv laden")
        deDectionary.Add(TranslationConstants.HELP_COLOR_STATUS, "Beantwortete und offene Fragen in verschiedenen Farben anzeigen")

        '' quess
        deDectionary.Add(TranslationConstants.TEXT_SAVEYOUR, "Antworten")
        ' Second half of the German split phrase "Antworten speichern".
        deDectionary.Add(TranslationConstants.TEXT_ANSWERS, "speichern")

        deDectionary.Add(TranslationConstants.TXT_ENABL_DB, "Bitte aktivieren Sie die Datenbank-Verwaltung")

        deDectionary.Add(TranslationConstants.STARTER_NOT_FOUND_DOWNLOAD, "Starter konnte nicht gefunden werden. Möchten Sie den Starter downloaden?")
        deDectionary.Add(TranslationConstants.STARTER_NOT_FOUND, "Starter nicht gefunden.")
        deDectionary.Add(TranslationConstants.ERROR_DOWNLOADING_STARTER, "Fehler beim Downloaden des Starters aufgetreten.")
        deDectionary.Add(TranslationConstants.DOWNLOAD_ERROR, "Fehler beim Downloaden.")
        deDectionary.Add(TranslationConstants.UPDATE_FAILED, "Das Update ist fehlgeschlagen!")
        deDectionary.Add(TranslationConstants.TYPE_FILTER, "Filter eingeben . . .")
        deDectionary.Add(TranslationConstants.TYPE_TEXT, "Typ:")
        ' Identical to the English text, so both languages show the same word here.
        deDectionary.Add(TranslationConstants.QUESTIONNAIRE_TEXT, "Questionniares")
        deDectionary.Add(TranslationConstants.QQ_FILES, "QQ Dateien")
        deDectionary.Add(TranslationConstants.ANSWERS, "Antworten")
        deDectionary.Add(TranslationConstants.QQA_FILES, "QQA Antwort-Dateien")

        deDectionary.Add(TranslationConstants.CHOOSE, "Auswählen")
        deDectionary.Add(TranslationConstants.CANCEL, "Abbrechen")
        deDectionary.Add(TranslationConstants.XCONTINUE, "Weiter")

        deDectionary.Add(TranslationConstants.ALL_SUPPORTED_FILES, "Alle unterstützten Formate")
        'AutoUpdater
        deDectionary.Add(TranslationConstants.UPDATE_AVAILABLE, "Update verfügbar")
        deDectionary.Add(TranslationConstants.UPDATE_AVAILABLE_LONGTEXT, "Ein Update ist verfügbar. Möchten Sie das Update installieren?")

        'ribons Details
        deDectionary.Add(TranslationConstants.TEXT_DATE, "Datum")
        deDectionary.Add(TranslationConstants.REQUESTTESTACCOUNT, "Testaccount anfordern")
        deDectionary.Add(TranslationConstants.HELPF1, "Hilfe (F1)")
        deDectionary.Add(TranslationConstants.TOOLTIP_MAINWINDOW_LANGUAGEBUTTON, "Auswahl der Sprache im Questionnaire.")
        deDectionary.Add(TranslationConstants.TOOLTIP_MAINWINDOW_ANSWEREDIT, "Wechsel der Arbeitsmodi von Velrifen. Es können die Fragen und Antwortmöglichkeiten editiert oder Antworten gegeben werden.")
        deDectionary.Add(TranslationConstants.TOOLTIP_MAINWINDOW_ADOPTANSWERS, "Bereits gegebene Antworten auf Standardfragen können autmatisch beigezogen werden.")
        deDectionary.Add(TranslationConstants.TOOLTIP_MAINWINDOW_SAVE_ANSWERS, "Antworten werden gesichert, um sie später automatisch beizuziehen.")
        deDectionary.Add(TranslationConstants.TOOLTIP_MAINWINDOW_SAVE_QUESTIONNAIRE, "Questionnaire wird als Velrifen- oder PDF-Datei gespeichert um diesen manuell wiederzusenden.")
        deDectionary.Add(TranslationConstants.TOOLTIP_MAINWINDOW_MAIL_QUESTIONNAIRE, "Questionnaire wird als PDF-Datei gespeichert und automatisch an eine Email angehängt.")
        deDectionary.Add(TranslationConstants.TOOLTIP_MAINWINDOW_DATABASE_QUESTIONNAIRE, "Questionnaire wird in der Offline-Datenbank zur späteren Verwendung gespeichert.")

        deDectionary.Add(TranslationConstants.TOOLTIP_CONFIGFORM_LBL_ADDRESS_HLP, "Die Adresse, die als Referenz im Fragebogen angegeben wird")
        ' Same German text as the sentence key "Automatically checks every 14 days…" added at the
        ' end of this method, so a lookup by the constant and a lookup by the sentence agree.
        deDectionary.Add(TranslationConstants.TOOLTIP_CONFIGFORM_LBL_AUTO_UPDATE, "Alle 14 Tage automatisch nach einem Update suchen")
        deDectionary.Add(TranslationConstants.TOOLTIP_CONFIGFORM_LABELTOOLTIP, "Tooltips anzeigen")
        deDectionary.Add(TranslationConstants.TOOLTIP_CONFIGFORM_AUTOSAVEDESCRIPTION, "Automatische Sicherungskopie (erfordert Velrifen-Neustart)")

        '' pdf
        deDectionary.Add(TranslationConstants.PDF_QUESTIONING_COMPANY, "Absender")
        deDectionary.Add(TranslationConstants.PDF_ANSWERING_COMPANY, "Empfänger / Beantwortendes Unternehmen")
        deDectionary.Add(TranslationConstants.PDF_COMPANY, "Firma")
        deDectionary.Add(TranslationConstants.PDF_NAME, "Name")
        deDectionary.Add(TranslationConstants.PDF_EMAIL, "Email")
        deDectionary.Add(TranslationConstants.PDF_TELEPHONE, "Tel.")
        deDectionary.Add(TranslationConstants.PDF_NUMBER, "Nr.")
        deDectionary.Add(TranslationConstants.PDF_QUESTION, "Frage")
        deDectionary.Add(TranslationConstants.PDF_ANSWER, "Antwort")
        deDectionary.Add(TranslationConstants.PDF_MAILBUTTON, "Zurück an den Absender")

        ' enDic.

        enDectionary.Add(TranslationConstants.TXT_PRODUCT_IS_ACTIVE, "This Product is activated.")
        ' More English entries are added after the German block. Order across the two dictionaries
        ' does not matter, but they must all be added before isLoaded is set.
        enDectionary.Add(TranslationConstants.TXT_ACTIVATION_FAILED, "Product activation failed. Please try again.")
        enDectionary.Add(TranslationConstants.TXT_PRODUCT_IS_NOT_ACTIVE, "This Product is NOT activated.")
        enDectionary.Add(TranslationConstants.TXT_PRODUCT_ACTIVATED, "This Product is now activated.")
        enDectionary.Add(TranslationConstants.TXT_REFRESH, "Refresh")
        enDectionary.Add(TranslationConstants.TXT_PRODUCT_ACTIVATION_FAILED, "Product activation failed. Please check your data entered.")
        enDectionary.Add(TranslationConstants.TXT_RESET_SUCCESSFUL, "reset successful")
        enDectionary.Add(TranslationConstants.TXT_ButtonLizenzlöschen, "Delete License")
        enDectionary.Add(TranslationConstants.TXT_RESET_ButtonAktivieren, "Activate")
        enDectionary.Add(TranslationConstants.TXT_ButtonManuellAktivieren, "Activate Manually")
        enDectionary.Add(TranslationConstants.TXT_LabelPassword, "Password:")
        enDectionary.Add(TranslationConstants.TXT_LabelKunde, "Costomer:")
        enDectionary.Add(TranslationConstants.TXT_FRM_TEXT, "Activation")
        enDectionary.Add(TranslationConstants.MSG_CONNECTION_ERR, "The application can't connect to the service please try again later")
        enDectionary.Add(TranslationConstants.PC_NAME, "PC Name")
        ' This key gets no German entry, so with language 2 the caller sees the key text or the
        ' default.
        enDectionary.Add(TranslationConstants.COMPUTER_ID, "Computer ID")
        enDectionary.Add(TranslationConstants.ONLINE_lICENCE_KEY_REQUSET, "Online license key request")
        enDectionary.Add(TranslationConstants.SEND_EMAIL_TO_REQUEST, "Email license key request")
        enDectionary.Add(TranslationConstants.PLEASE_CONTACT_ME_BE_EMAIL_TELEPHONE, "Please contact me be email or telephone")

        ' {0} takes the questionnaire name and {1} the time it was last edited. The German entry
        ' below uses the same placeholders.
        enDectionary.Add(TranslationConstants.OPENAUTOSAVEDFILE, "An automatically saved questionnaire '{0}', last edited {1} is detected. Do you want to load this questionnaire?")


        ' English sentence keys that map to themselves. They let code that already holds the
        ' English tooltip text look up its German form, which is added at the end of this method.
        enDectionary.Add("Automatically checks every 14 days if there are updates available", "Automatically checks every 14 days if there are updates available")
        enDectionary.Add("Show helpful tooltips", "Show helpful tooltips")
        enDectionary.Add("Autosaves Questionnaires (changing this requires a restart of velrifen)", "Autosaves Questionnaires (changing this requires a restart of velrifen)")

        deDectionary.Add(TranslationConstants.TXT_PRODUCT_IS_ACTIVE, "Dieses Produkt ist aktiviert.")
        deDectionary.Add(TranslationConstants.TXT_ACTIVATION_FAILED, "Die Aktivierung ist fehlgeschlagen, bitte versuchen Sie es erneut.")
        deDectionary.Add(TranslationConstants.TXT_PRODUCT_IS_NOT_ACTIVE, "Dieses Produkt ist nicht aktiviert.")
        deDectionary.Add(TranslationConstants.TXT_PRODUCT_ACTIVATED, "Dieses Produkt ist nun aktiviert.")
        deDectionary.Add(TranslationConstants.TXT_REFRESH, "Aktualisieren")
        deDectionary.Add(TranslationConstants.TXT_PRODUCT_ACTIVATION_FAILED, "Aktivierung fehlgeschlagen. Bitte überprüfen Sie die eingegebenen Daten.")
        deDectionary.Add(TranslationConstants.TXT_RESET_SUCCESSFUL, "erfolgreich")
        deDectionary.Add(TranslationConstants.TXT_ButtonLizenzlöschen, "Lizenz löschen")
        deDectionary.Add(TranslationConstants.TXT_RESET_ButtonAktivieren, "Aktivieren")
        deDectionary.Add(TranslationConstants.TXT_ButtonManuellAktivieren, "Manuell aktivieren")
        deDectionary.Add(TranslationConstants.TXT_LabelPassword, "Password:")
        deDectionary.Add(TranslationConstants.TXT_LabelKunde, "Kunde:")
        deDectionary.Add(TranslationConstants.TXT_FRM_TEXT, "Aktivierung")
        deDectionary.Add(TranslationConstants.MSG_CONNECTION_ERR, "Die Anwendung kann nicht mit dem Dienst verbunden werden, bitte probieren Sie es später noch einmal.")
        deDectionary.Add(TranslationConstants.PC_NAME, "PC Name")
        deDectionary.Add(TranslationConstants.ONLINE_lICENCE_KEY_REQUSET, "Lizenz-Schlüssel online anfordern")
        deDectionary.Add(TranslationConstants.SEND_EMAIL_TO_REQUEST, "Lizenz-Schlüssel per Mail anfordern")
        deDectionary.Add(TranslationConstants.PLEASE_CONTACT_ME_BE_EMAIL_TELEPHONE, "Wir bitten um Kontaktaufnahme per Email oder Telefon")

        deDectionary.Add(TranslationConstants.ANSWERING_COMPANY, "Antwortendes Unternehmen")
        deDectionary.Add(TranslationConstants.QUESTIONING_COMPANY, "Fragendes Unternehmen")

        ' The German message-box titles add a one-letter tag in brackets, which the English titles
        ' do not have.
        deDectionary.Add(TranslationConstants.QCMSGMESSAGE, "Velrifen Meldung (I)")
        deDectionary.Add(TranslationConstants.QCMSGALARM, "Velrifen Alarm (A)")
        deDectionary.Add(TranslationConstants.QCMSGERROR, "Velrifen Fehler (E)")
        deDectionary.Add(TranslationConstants.QCMSGWARN, "Velrifen Warning (W)")

        deDectionary.Add(TranslationConstants.OPENAUTOSAVEDFILE, "Ein automatisch gespeicherter Fragebogen '{0}' vom {1} wurde gefunden. Möchten Sie diesen Fragebogen laden?")
        ' German text for the literal sentence key added to the English dictionary earlier, so a
        ' caller passing the English sentence with language 2 gets this text.
        deDectionary.Add("Update of the database of questions. Do you want to proceed?", "Aktualsiserung Ihre Fragen-Datenbank. Fortfahren?")
        deDectionary.Add("Database Update", "Aktualisierung der Datenbank")

        ' Pairs with the English sentence keys above. Each German text here matches the one stored
        ' under the corresponding TOOLTIP_CONFIGFORM constant.
        deDectionary.Add("Automatically checks every 14 days if there are updates available", "Alle 14 Tage automatisch nach einem Update suchen")
        deDectionary.Add("Show helpful tooltips", "Tooltips anzeigen")
        deDectionary.Add("Autosaves Questionnaires (changing this requires a restart of velrifen)", "Automatische Sicherungskopie (erfordert Velrifen-Neustart)")
        ' Reached only after every Add above has succeeded, so a True flag guarantees that both
        ' dictionaries are complete.
        isLoaded = True

    End Sub

    ''' <summary>
    ''' Changes only the language used by Translate(key). It does not load the dictionaries or check
    ''' the value, so any number other than 1 or 2 makes Translate(key) return keys unchanged.
    ''' </summary>
    Public Shared Sub setLanguage(value As Integer)
        intLanguage = value
    End Sub

    ''' <summary>
    ''' Looks up a translation in the database by key and lowercased ISO code. The result is
    ''' returned as the lookup gives it, and TranslateISO passes it on when it is not Nothing.
    ''' </summary>
    Private Shared Function dbtranslate(key As String, pLanguageIsoCode As String) As String
        If DBLayer.connection Is Nothing Then Return Nothing ' no connection yet, as at the update check
        ' Both values are inserted into the SQL text with each single quote doubled, so a key such
        ' as it's becomes 'it''s' inside the literal. The code is lowercased first, so "DE" is
        ' looked up as 'de'.
        Return DBLayer.LookUpQuery("select ttext from stbl_translation where key = '" & Replace(key, "'", "''") & "' and isocode = '" & Replace(pLanguageIsoCode.ToLower(), "'", "''") & "'", False)
    End Function

End Class
