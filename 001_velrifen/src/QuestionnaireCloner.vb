''' <summary>
''' Builds an independent copy of a questionnaire by walking its tree top-down. The questionnaire
''' overload copies its header fields and clones each question; the question overload clones its
''' formatting and, for single- and multiple-choice questions, each answer; the answer overload
''' clones its formatting as well. Every overload returns Nothing for a Nothing source and fills a
''' newly constructed object, so it relies on those constructors to create the Questions and Answers
''' collections it adds to. Plain fields are copied by assignment, so only the model objects, their
''' collections and the FormatingModel instances are new.
''' </summary>
Public Class QuestionnaireCloner
    Public Shared Function Clone(ByVal source As QuestionnaireModel) As QuestionnaireModel
        Dim returner As QuestionnaireModel = Nothing
        If (Not source Is Nothing) Then
            returner = New QuestionnaireModel()
            returner.QQCompany = source.QQCompany
            returner.QQACompany = source.QQACompany
            returner.LANGUAGE = source.LANGUAGE
            returner.QuestionnaireMode = source.QuestionnaireMode
            returner.DateAndTime = source.DateAndTime
            returner.Description = source.Description
            returner.QQEmail = source.QQEmail
            returner.QQAEmail = source.QQAEmail
            returner.QQGUID = source.QQGUID
            returner.QQAGUID = source.QQAGUID
            returner.LK = source.LK
            returner.QQName = source.QQName
            returner.QQAName = source.QQAName
            returner.QQALK = source.QQALK
            returner.QQTelphone = source.QQTelphone
            returner.QQATelphone = source.QQATelphone
            returner.XID = source.XID
            returner.XNAME = source.XNAME
            returner.QCVERSION = source.QCVERSION
            returner.QCTYPE = source.QCTYPE
            returner.QQAPartnerTitle = source.QQAPartnerTitle
            ' Overload resolution picks Clone(QuestionModel) from the loop variable's type. A
            ' Nothing source.Questions collection throws here instead of giving an empty list.
            For Each Question As QuestionModel In source.Questions
                returner.Questions.Add(Clone(Question))
            Next Question

        End If
        Return returner
    End Function

    Public Shared Function Clone(ByVal source As QuestionModel) As QuestionModel

        Dim returner As QuestionModel = Nothing
        If Not source Is Nothing Then
            returner = New QuestionModel()
            returner.BehaviourType = source.BehaviourType
            returner.QuestionId = source.QuestionId
            returner.QuestionText = source.QuestionText
            returner.FontStyle = Clone(source.FontStyle)
            returner.AnswerText = source.AnswerText
            returner.QuestionInternalId = source.QuestionInternalId
            ' Parent is set by plain assignment rather than through a Clone overload, so the copy
            ' refers to the same Parent value as the source.
            returner.Parent = source.Parent
            returner.nLines = source.nLines
            returner.nWidth = source.nWidth
            returner.Theme = source.Theme
            returner.Criteria1 = source.Criteria1
            returner.Criteria2 = source.Criteria2
            returner.QM_language = source.QM_language
            returner.StatusLanguage = source.StatusLanguage
            returner.StatusAnswer = source.StatusAnswer
            ' Answers are copied only for these two types. Answers stored on a question of any
            ' other type are dropped, and the copy keeps whatever Answers a new QuestionModel
            ' starts with.
            If (returner.BehaviourType = QuestionType.SingleChoice) Or (returner.BehaviourType = QuestionType.MultiChoice) Then
                For Each mAnswer As AnswerModel In source.Answers
                    returner.Answers.Add(Clone(mAnswer))
                Next mAnswer
            End If

        End If
        Return returner
    End Function

    Public Shared Function Clone(ByVal source As AnswerModel) As AnswerModel

        Dim returner As AnswerModel = Nothing
        If Not source Is Nothing Then
            returner = New AnswerModel()
            returner.FontStyle = Clone(source.FontStyle)
            returner.AnswerText = source.AnswerText
            returner.AnswerInternalId = source.AnswerInternalId

        End If
        Return returner
    End Function

    Public Shared Function Clone(ByVal source As FormatingModel) As FormatingModel
        Dim returner As FormatingModel = Nothing
        If Not source Is Nothing Then
            returner = New FormatingModel()
            returner.FontDecoration = source.FontDecoration
            returner.FontName = source.FontName
            returner.FontSize = source.FontSize

        End If
        Return returner
    End Function

End Class
