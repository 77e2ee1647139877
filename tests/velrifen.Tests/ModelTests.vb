Imports velrifen

''' <summary>The models behind the editing grid and the survey list.</summary>
Public Class ModelTests

    Private Shared Function Numbered(ParamArray rows As Object()) As QuestionnaireModel
        Dim q As New QuestionnaireModel
        For i = 0 To rows.Length - 1 Step 2
            q.Questions.Add(New QuestionModel With {.QuestionId = CStr(rows(i)), .BehaviourType = CType(rows(i + 1), QuestionType)})
        Next
        Return q
    End Function

    <Fact>
    Public Sub ARowPastedAfterATopLevelQuestionShiftsTheQuestionsBelow()
        Dim q = Numbered("1", QuestionType.FlatText, "2", QuestionType.FlatText, "2.1", QuestionType.FlatText)
        q.Questions.Insert(1, New QuestionModel)
        Assert.Equal({"1", "2", "3", "3.1"}, q.Questions.Select(Function(x) x.QuestionId))
    End Sub

    <Fact>
    Public Sub OnlyRowsNumberedUnderAnEnumerationBelongToIt()
        ' The renumbering that sets each row's theme from this test reports its errors through
        ' the main window, which Mono can't load, so the test is asked directly.
        Dim isunder = GetType(QuestionnaireModel).GetMethod("isunder", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        Dim q As New QuestionnaireModel
        Assert.True(CBool(isunder.Invoke(q, {"1", "1.1"})))
        Assert.False(CBool(isunder.Invoke(q, {"1", "10"})))
    End Sub

    <Fact>
    Public Sub ANewSurveyDescriptionIsAnnouncedUnderItsPropertyName()
        Dim survey As New SurveyModel
        Dim changed As New List(Of String)
        AddHandler survey.PropertyChanged, Sub(s, e) changed.Add(e.PropertyName)
        survey.SurveyQQdescription = "Yearly review"
        Assert.Equal({NameOf(SurveyModel.SurveyQQdescription)}, changed)
    End Sub

End Class
