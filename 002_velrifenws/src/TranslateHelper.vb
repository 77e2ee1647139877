''' <summary>
''' Maps string keys to user-interface text in one of two languages, held in shared dictionaries,
''' and returns the key or a caller-given default when no entry exists. Both public Translate
''' overloads pass their work to the three-argument form. On first use, that form builds both
''' dictionaries through Load, then picks one by a numeric language code: 1 for the English table
''' and 2 for the German one. The current language is kept in shared state. setLanguage writes it,
''' the one-argument overload reads it, and the three-argument overload overwrites it with whatever
''' language it was given. All members are Shared, so no instance is needed.
''' </summary>
Public Class TranslateHelper

    ''' <summary>
    ''' Current language code used by the one-argument Translate. It starts at 0 as an Integer,
    ''' which matches neither table. So until setLanguage or a Translate call with a language runs,
    ''' Translate(key) returns the key text unchanged, after loading the tables. Both setLanguage
    ''' and the three-argument Translate write this field.
    ''' </summary>
    Private Shared intLanguage As Integer
    ''' <summary>
    ''' English table, language code 1, keyed by TranslationConstants values. Load creates and fills
    ''' it, and it stays Nothing until Load runs.
    ''' </summary>
    Private Shared enDectionary As Dictionary(Of String, String)
    ''' <summary>
    ''' German table, language code 2. Its keys do not mirror the English table exactly, so a key
    ''' present in one table may be missing from the other and then falls back to the default or key
    ''' in Translate.
    ''' </summary>
    Private Shared deDectionary As Dictionary(Of String, String)

    ''' <summary>
    ''' Guards the lazy fill in Translate. Load sets it True only as its last step, so a Load that
    ''' throws leaves it False and the next Translate call runs Load again from the start.
    ''' </summary>
    Private Shared isLoaded As Boolean = False
    ''' <summary>
    ''' Translates using the shared current language. It passes intLanguage back into the
    ''' three-argument overload, which writes it again, so the stored language does not change.
    ''' Example: after setLanguage(2), Translate(TranslationConstants.MENU_BUTTON_EXIT) returns
    ''' "Beenden" from the German table.
    ''' </summary>
    Public Shared Function Translate(ByVal key As String) As String
        Return Translate(key, intLanguage, "")

    End Function

    ''' <summary>
    ''' Translates into the given language, with the key as fallback. It inherits a side effect from
    ''' the three-argument overload: the given language becomes the shared current language for
    ''' later one-argument calls.
    ''' </summary>
    Public Shared Function Translate(ByVal key As String, ByVal language As Integer) As String
        Return Translate(key, language, "")
    End Function

    ''' <summary>
    ''' Core lookup behind the other overloads. It prefers the table entry for the key in the chosen
    ''' language, then defaultValue if that is not empty, then the key itself. Example:
    ''' Translate(MENU_BUTTON_EXPORT, 1, "Export") returns "Export" because the English table has no
    ''' such key, while Translate(MENU_BUTTON_EXPORT, 2, "X") returns "Export" from the German
    ''' table. For language 1 or 2 the key must not be Nothing, since Dictionary.TryGetValue throws
    ''' ArgumentNullException for a null key.
    ''' </summary>
    Public Shared Function Translate(ByVal key As String, ByVal language As Integer, ByVal defaultValue As String) As String

        ' Lazy initialisation: the tables are built on the first Translate call, not when the type
        ' is first touched, so calling setLanguage alone never triggers Load.
        If Not isLoaded Then
            Load()

        End If
        ' Stores the requested language as the new current one, even for codes other than 1 or 2.
        ' For example, Translate(key, 5) makes later one-argument calls return keys or defaults
        ' untranslated until a valid code is set again.
        intLanguage = language
        Dim strValue As String
        ' VB string comparison treats Nothing as equal to "", so both an empty default and a
        ' Nothing default fall back to the key.
        If defaultValue <> "" Then
            strValue = defaultValue
        Else
            strValue = key
        End If
        ' Only codes 1 and 2 have tables. Any other code skips both branches and returns the
        ' fallback chosen above.
        If (language = 1) Then
            Dim strNewValue As String = String.Empty
            ' On a miss, strValue is left as it is, so the default or key survives. On a hit, the
            ' table text replaces it even when the caller supplied a default.
            If enDectionary.TryGetValue(key, strNewValue) Then
                strValue = strNewValue
            End If

        ElseIf (language = 2) Then
            ' Same lookup against the German table. The German table has no COMPUTER_ID entry, so
            ' Translate(TranslationConstants.COMPUTER_ID, 2) returns the key's own string value.
            Dim strNewValue As String = String.Empty
            If deDectionary.TryGetValue(key, strNewValue) Then
                strValue = strNewValue
            End If
        End If


        Return strValue
    End Function

    ''' <summary>
    ''' Fills both tables with fixed pairs in this order: the main English entries, the main German
    ''' entries, a second English block of activation and licensing texts, then the matching German
    ''' block and the remaining German message and template texts. Dictionary.Add throws
    ''' ArgumentException when a key is already present. So adding the same constant twice to one
    ''' table, or two constants that share a value, stops the fill at that line. A new key needs an
    ''' Add in each table that should translate it; otherwise that language shows the fallback.
    ''' </summary>
    Private Shared Sub Load()
        ' Wrapping the whole fill keeps an Add failure from surfacing as an exception in the
        ' Translate caller; it is reported in the Catch below instead.
        Try
            ' Creating a fresh dictionary discards any table left partly filled by an earlier
            ' failed attempt, so a retry does not hit duplicate-key errors from entries that were
            ' already added.
            enDectionary = New Dictionary(Of String, String)

            enDectionary.Add(TranslationConstants.DB_OPTIONS, "Database options")
            enDectionary.Add(TranslationConstants.HELP_MENU, "Show help")
            enDectionary.Add(TranslationConstants.MENU_BUTTON_ABOUT, "Info")
            enDectionary.Add(TranslationConstants.SAVE_ANSWER_QUESTION, "Do you want to save answers?")
            enDectionary.Add(TranslationConstants.MENU_BUTTON_FILE, "File")
            enDectionary.Add(TranslationConstants.REQUST_LK, "Request license key")
            enDectionary.Add(TranslationConstants.HELP, "?")
            ' TXT_ButtonCustReq and REQUST_LK are separate keys with nearly the same English text
            ' and identical German text. Values may repeat freely; only keys have to be unique
            ' within one table.
            enDectionary.Add(TranslationConstants.TXT_ButtonCustReq, "Request License Key")
            enDectionary.Add(TranslationConstants.MAINTAINPARTNER_MENU, "Maintain partner")
            enDectionary.Add(TranslationConstants.Survey_MENU, "Survey Management")
            enDectionary.Add(TranslationConstants.DISPLAYQUESTION_MENU, "Display questions")
            enDectionary.Add(TranslationConstants.MANAGESURVEY_MENU, "Manage surveys")
            enDectionary.Add(TranslationConstants.MENU_BUTTON_NEW_QUESTIONNAIR, "New questionnaire")
            enDectionary.Add(TranslationConstants.MENU_BUTTON_OPEN_QUESTIONNAIR, "Open questionnaire")
            enDectionary.Add(TranslationConstants.MENU_BUTTON_SAVE_QUESTIONNAIR, "Save questionnaire to file")
            enDectionary.Add(TranslationConstants.MENU_BUTTON_SAVE_ANSWERS, "Save answers")
            enDectionary.Add(TranslationConstants.MENU_SAVEA_OUTLOOK, "Save answers and send file per E-Mail")
            enDectionary.Add(TranslationConstants.MENU_SAVEQ_OUTLOOK, "Save questionnaire and send file per E-Mail")
            enDectionary.Add(TranslationConstants.MENU_SAVE_DATABASE, "Save questionnaire in database")
            enDectionary.Add(TranslationConstants.MENU_BUTTON_PRINT, "Print")
            enDectionary.Add(TranslationConstants.MENU_BUTTON_EXIT, "Exit")
            enDectionary.Add(TranslationConstants.MENU_BUTTON_ACTIVATION, "Activation")
            enDectionary.Add(TranslationConstants.LABEL_COMPANY, "Company")
            enDectionary.Add(TranslationConstants.LABEL_TITEL, "Titel")
            enDectionary.Add(TranslationConstants.LABEL_OPEN, "Open")
            enDectionary.Add(TranslationConstants.LABEL_OPEN_FOR, "Open for")
            ' LABEL_ADOPT_ANSWER_FROM and LABEL_EXISTING_QUESTIONNAIRES hold the two halves of one
            ' phrase: "Adopt" + "answers" here, while German uses "Antworten" first and
            ' "übernehmen" second. Word order is handled by giving each half its own text per
            ' language, so both halves must be changed together.
            enDectionary.Add(TranslationConstants.LABEL_ADOPT_ANSWER_FROM, "Adopt")
            enDectionary.Add(TranslationConstants.LABEL_EXISTING_QUESTIONNAIRES, "answers")
            enDectionary.Add(TranslationConstants.HELP_LANGUAGE, "Language to display menu text")
            enDectionary.Add(TranslationConstants.MENU_BUTTON_LANGUAGE, "Language")
            enDectionary.Add(TranslationConstants.MENU_BUTTON_ENGLISH, "English")
            enDectionary.Add(TranslationConstants.MENU_BUTTON_GERMAN, "German")
            enDectionary.Add(TranslationConstants.MENU_BUTTON_HELP, "?")
            enDectionary.Add(TranslationConstants.MENU_GC_QUESTION_ID, "Question No.")
            enDectionary.Add(TranslationConstants.MENU_GC_QUESTION_TEXT, "Question")
            enDectionary.Add(TranslationConstants.MENU_GC_BEHAVIOUR_TYPE, "Type")
            enDectionary.Add(TranslationConstants.MENU_GC_ANSWER, "Answer")
            enDectionary.Add(TranslationConstants.REQUESTTESTACCOUNT, "Request test account")
            enDectionary.Add(TranslationConstants.ABOUT_WINDOW_TITLE, "About")
            ' The {0} placeholder is returned as is, because Translate does no formatting. The
            ' caller has to fill it, for example
            ' String.Format(Translate(TranslationConstants.ABOUT_VERSION), versionText).
            enDectionary.Add(TranslationConstants.ABOUT_VERSION, "Version {0}")
            ' The trailing space lets callers append a date directly after the label. The German
            ' EXPIRES_ON text keeps the same trailing space.
            enDectionary.Add(TranslationConstants.EXPIRES_ON, "Valid until: ")
            enDectionary.Add(TranslationConstants.TXT_EDIT, "Edit")
            enDectionary.Add(TranslationConstants.TXT_ANSWER, "Answers")
            enDectionary.Add(TranslationConstants.TXT_QUES_SAVE_MSG, "Save changes in the current document?")
            enDectionary.Add(TranslationConstants.TXT_QUES_SAVE_TITLE, "Save changes?")
            ' The trailing vbCrLf puts whatever the caller appends, such as exception text, on its
            ' own line. The German entry ends the same way.
            enDectionary.Add(TranslationConstants.TXT_ERROR_SAVE_MESSAGE, "Saving not possible, please check error " & vbCrLf)
            enDectionary.Add(TranslationConstants.TXT_ERROR_SAVE_TITLE, "Error")
            enDectionary.Add(TranslationConstants.TXT_ANSWER_QUESTIONNIRE, "Answer questionnaire")
            enDectionary.Add(TranslationConstants.TXT_ANSWERED_QUESTIONNIRE, "Answered questions")
            enDectionary.Add(TranslationConstants.TXT_EDIT_QUESTIONNIRE, "Edit questionnaire")
            enDectionary.Add(TranslationConstants.TXT_ERROR_LOAD_FILE, "Loading file not possible!")
            enDectionary.Add(TranslationConstants.QUWS_WINDOW_TITLE, "Question")
            enDectionary.Add(TranslationConstants.QUWS_WINDOW_TEXT_LINE_ONE, "This change will create a new ID and request a new answer!")
            enDectionary.Add(TranslationConstants.QUWS_WINDOW_TEXT_LINE_TWO, "Continue to change?")
            enDectionary.Add(TranslationConstants.QUWS_WINDOW_CHK_REMEMBER_CHOICE, "Save my choice and don't ask again.")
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
            enDectionary.Add(TranslationConstants.INFOTEXT, "Info text")
            enDectionary.Add(TranslationConstants.HELP_UPDATETEMPLATES, "Templates can be automatically downloaded when starting Velrifen, which may take some seconds.")
            enDectionary.Add(TranslationConstants.MENU_BUTTON_UPDATETEMPLATES, "update automatically when starting Velrifen")
            enDectionary.Add(TranslationConstants.PLS_MAINTAIN_NAME, "Please maintain the company name & your name")
            enDectionary.Add(TranslationConstants.FILE_NOT_SAVED, "The file was not saved!")
            enDectionary.Add(TranslationConstants.SAVEQUESTIONNAIRE_MENU, "Save questionnaire")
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
            ' vbCr splits this help text into two lines, whereas the German HELP_BROWSERTYPE text
            ' is a single line.
            enDectionary.Add(TranslationConstants.HELP_BROWSERTYPE, "Select the browser to display help text etc. " + vbCr + "'External' is your standard web browser.")
            ' TEXT_SAVEYOUR and TEXT_ANSWERS are another split phrase. English gives "Save your" +
            ' "answers" and German gives "Antworten" + "speichern", so each language reads
            ' naturally only when the two are shown in this sequence.
            enDectionary.Add(TranslationConstants.TEXT_SAVEYOUR, "Save your")
            enDectionary.Add(TranslationConstants.TEXT_ANSWERS, "answers")
            enDectionary.Add(TranslationConstants.TXT_ENABL_DB, "Please enable DB management")
            enDectionary.Add(TranslationConstants.TXT_SOME_Q, "some questions found in DB with different text so they were updated")
            enDectionary.Add(TranslationConstants.TXT_SAVED, "Entries saved in Database for ")
            enDectionary.Add(TranslationConstants.DB_NOT_ENABL, "DB management not enabled")
            enDectionary.Add(TranslationConstants.BUTTON_EXPERT_SETTINGS, "Additional Settings")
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
            enDectionary.Add(TranslationConstants.CHOOSE, "choose")
            enDectionary.Add(TranslationConstants.CANCEL, "cancel")
            enDectionary.Add(TranslationConstants.ALL_SUPPORTED_FILES, "All supported files")
            enDectionary.Add(TranslationConstants.UPDATE_AVAILABLE, "Update available")
            enDectionary.Add(TranslationConstants.UPDATE_AVAILABLE_LONGTEXT, "An update is available. Do you want to download it now?")
            ' The English message titles for these four keys are added here. Their German
            ' counterparts are added near the end of Load and carry a one-letter suffix in
            ' parentheses.
            enDectionary.Add(TranslationConstants.QCMSGMESSAGE, "Velrifen Message")
            enDectionary.Add(TranslationConstants.QCMSGALARM, "Velrifen Alarm")
            enDectionary.Add(TranslationConstants.QCMSGERROR, "Velrifen Error")
            enDectionary.Add(TranslationConstants.QCMSGWARN, "Velrifen Warning")
            enDectionary.Add(TranslationConstants.TEXT_DATE, "Date")
            enDectionary.Add(TranslationConstants.HELPF1, "Help (F1)")
            enDectionary.Add(TranslationConstants.TEMPLATEIMPORTED, "Template questions were imported.")
            enDectionary.Add(TranslationConstants.DBSUCCESSUPDATED, "The database was successfully updated.")
            enDectionary.Add(TranslationConstants.TEMPLATEUPTODATE, "All template questions are up to date.")

            ' German entries follow in a different key order from the English block. Order does
            ' not matter to the dictionary, but each key may appear at most once in this table.
            deDectionary = New Dictionary(Of String, String)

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
            deDectionary.Add(TranslationConstants.MENU_BUTTON_SAVE_QUESTIONNAIR, "In Datei")
            deDectionary.Add(TranslationConstants.MENU_BUTTON_SAVE_ANSWERS, "Antworten sichern")
            deDectionary.Add(TranslationConstants.MENU_BUTTON_PRINT, "Drucken")
            deDectionary.Add(TranslationConstants.MENU_BUTTON_EXIT, "Beenden")
            deDectionary.Add(TranslationConstants.MENU_BUTTON_ACTIVATION, "Aktivierung")
            deDectionary.Add(TranslationConstants.MENU_BUTTON_HELP, "?")
            deDectionary.Add(TranslationConstants.BUTTON_EXPERT_SETTINGS, "Zusätzliche Einstellungen")
            deDectionary.Add(TranslationConstants.DB_OPTIONS, "Datenbank Optionen")
            deDectionary.Add(TranslationConstants.TXT_SOME_Q, "Für einige Fragen wurde der abweichende Text geringfügig angepaßt")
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
            deDectionary.Add(TranslationConstants.MANAGESURVEY_MENU, "Umfragen verwalten")
            deDectionary.Add(TranslationConstants.HELP_COMPANY, "Die Adresse, die als Referenz im Fragebogen angegeben wird")
            deDectionary.Add(TranslationConstants.COMPANY, "Firma")
            deDectionary.Add(TranslationConstants.ADDRESS_STREET, "Straße / Haus-Nr.")
            deDectionary.Add(TranslationConstants.POSTCODE_CITY, "PLZ und Ort")
            deDectionary.Add(TranslationConstants.CONUTRY, "Staat")
            deDectionary.Add(TranslationConstants.NAME, "Name")
            deDectionary.Add(TranslationConstants.EMAIL, "Email")
            deDectionary.Add(TranslationConstants.TELEPHONE, "Telefon")
            deDectionary.Add(TranslationConstants.SAVE_ANSWER_QUESTION, "Möchten Sie die Antworten speichern?")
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
            deDectionary.Add(TranslationConstants.COMBO_SINGLE_CHOICE, "Single Choice")
            deDectionary.Add(TranslationConstants.COMBO_DATE, "Datum")
            deDectionary.Add(TranslationConstants.COMBO_MULTICHOICE, "Multiple Choice")
            deDectionary.Add(TranslationConstants.CHAPTER, "Kapitel")
            deDectionary.Add(TranslationConstants.INFOTEXT, "Info-Text")
            ' MENU_BUTTON_SETTINGS here, plus the browser-type and export/import keys below, have
            ' no English entries. With language 1 they return the caller's default or the key.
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
            deDectionary.Add(TranslationConstants.COLOR_STATUS, "Status Farbe")
            deDectionary.Add(TranslationConstants.BTNLEVELDOWN, "Ebene tiefer nummerieren")
            deDectionary.Add(TranslationConstants.BTNLEVELUP, "Ebene höher nummerieren")
            deDectionary.Add(TranslationConstants.BTNRENMUBRING, "Neunummerierung")
            deDectionary.Add(TranslationConstants.BTNINSERTABOVE, "Darüber einfügen")
            deDectionary.Add(TranslationConstants.BTNINSERTBLOW, "Darunter einfügen")
            deDectionary.Add(TranslationConstants.BTNDELETE, "Löschen")
            deDectionary.Add(TranslationConstants.BTNLOADQUESTIONSFROMFILE, "Anfügen aus Datei")
            deDectionary.Add(TranslationConstants.BTNQUESTIONDETAILS, "Details zur Frage")
            deDectionary.Add(TranslationConstants.BTNLOADANSERSFROMFILE, "Antworten aus Datei laden")
            deDectionary.Add(TranslationConstants.BTNSELECTANSWERSFROMDB, "Antworten aus Datenbank laden")
            deDectionary.Add(TranslationConstants.BTNLOADANSWERSFROMARCHIVE, "Antworten aus Archiv laden")
            deDectionary.Add(TranslationConstants.BTNLOADNEWESTANSWERSFROMARCHIVE, "Neueste Antworten aus Archiv laden")
            deDectionary.Add(TranslationConstants.HELP_COLOR_STATUS, "Beantwortete und offene Fragen in verschiedenen Farben anzeigen")
            deDectionary.Add(TranslationConstants.TEXT_SAVEYOUR, "Antworten")
            deDectionary.Add(TranslationConstants.TEXT_ANSWERS, "speichern")
            deDectionary.Add(TranslationConstants.TXT_ENABL_DB, "Bitte aktivieren Sie die Datenbank-Verwaltung")
            deDectionary.Add(TranslationConstants.STARTER_NOT_FOUND_DOWNLOAD, "Starter konnte nicht gefunden werden. Möchten Sie den Starter downloaden?")
            deDectionary.Add(TranslationConstants.STARTER_NOT_FOUND, "Starter nicht gefunden.")
            deDectionary.Add(TranslationConstants.ERROR_DOWNLOADING_STARTER, "Fehler beim Downloaden des Starters aufgetreten.")
            deDectionary.Add(TranslationConstants.DOWNLOAD_ERROR, "Fehler beim Downloaden.")
            deDectionary.Add(TranslationConstants.UPDATE_FAILED, "Das Update ist fehlgeschlagen!")
            deDectionary.Add(TranslationConstants.TYPE_FILTER, "Filter eingeben . . .")
            deDectionary.Add(TranslationConstants.TYPE_TEXT, "Typ:")
            ' QUESTIONNAIRE_TEXT has the same text in both tables, so switching language does not
            ' change what it shows.
            deDectionary.Add(TranslationConstants.QUESTIONNAIRE_TEXT, "Questionniares")
            deDectionary.Add(TranslationConstants.QQ_FILES, "QQ Dateien")
            deDectionary.Add(TranslationConstants.ANSWERS, "Antworten")
            deDectionary.Add(TranslationConstants.QQA_FILES, "QQA Antwort-Dateien")
            deDectionary.Add(TranslationConstants.CHOOSE, "Auswählen")
            deDectionary.Add(TranslationConstants.CANCEL, "Abbrechen")
            deDectionary.Add(TranslationConstants.ALL_SUPPORTED_FILES, "Alle unterstützten Formate")
            deDectionary.Add(TranslationConstants.UPDATE_AVAILABLE, "Update verfügbar")
            deDectionary.Add(TranslationConstants.UPDATE_AVAILABLE_LONGTEXT, "Ein Update ist verfügbar. Möchten Sie das Update installieren?")
            deDectionary.Add(TranslationConstants.TEXT_DATE, "Datum")
            deDectionary.Add(TranslationConstants.REQUESTTESTACCOUNT, "Testaccount anfordern")
            deDectionary.Add(TranslationConstants.HELPF1, "Hilfe (F1)")

            ' Second English block, for the activation and licensing texts. It runs after the
            ' German table is built, so it is reached only when every earlier Add succeeded, and
            ' none of its keys may repeat one already in the English table.
            enDectionary.Add(TranslationConstants.TXT_PRODUCT_IS_ACTIVE, "This Product is activated.")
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
            ' COMPUTER_ID has no German counterpart below, so German lookups of it fall back to
            ' the default or the key.
            enDectionary.Add(TranslationConstants.COMPUTER_ID, "Computer ID")
            enDectionary.Add(TranslationConstants.ONLINE_lICENCE_KEY_REQUSET, "Online license key request")
            enDectionary.Add(TranslationConstants.SEND_EMAIL_TO_REQUEST, "Email license key request")
            enDectionary.Add(TranslationConstants.PLEASE_CONTACT_ME_BE_EMAIL_TELEPHONE, "Please contact me be email or telephone")


            ' German activation and licensing texts, matching the second English block key for key
            ' except COMPUTER_ID.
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

            ' German titles for the four message kinds. Unlike the English titles added earlier,
            ' each ends with a one-letter marker in parentheses.
            deDectionary.Add(TranslationConstants.QCMSGMESSAGE, "Velrifen Meldung (I)")
            deDectionary.Add(TranslationConstants.QCMSGALARM, "Velrifen Alarm (A)")
            deDectionary.Add(TranslationConstants.QCMSGERROR, "Velrifen Fehler (E)")
            deDectionary.Add(TranslationConstants.QCMSGWARN, "Velrifen Warning (W)")

            ' Template and database status texts close the German table. Their English versions
            ' were added at the end of the first English block.
            deDectionary.Add(TranslationConstants.TEMPLATEIMPORTED, "Vorlage-Fragen wurden importiert.")
            deDectionary.Add(TranslationConstants.DBSUCCESSUPDATED, "Fragen in Datenbank wurden aktualisiert.")
            deDectionary.Add(TranslationConstants.TEMPLATEUPTODATE, "Alle Vorlage-Fragen sind aktuell.")


            ' Marking the load as done is the last statement in the Try, so it runs only when
            ' every Add above completed without throwing.
            isLoaded = True
        Catch ex As Exception
            ' The exception is shown in a message box and not rethrown. The calling Translate then
            ' continues to its lookup as if Load had returned, and isLoaded stays False for a
            ' retry on the next call.
            MsgBox("Error in TranslateHelper " + ex.Message)
        End Try

    End Sub


    ''' <summary>
    ''' Sets the current language for later one-argument Translate calls, without loading the tables
    ''' or checking the code. Values other than 1 and 2 are accepted and make those calls return
    ''' keys or defaults unchanged.
    ''' </summary>
    Public Shared Sub setLanguage(ByVal value As Integer)
        intLanguage = value
    End Sub

End Class
