Imports System.ComponentModel

''' <summary>
''' How a question is answered. Each Description is the translation key of the type's name.
''' FlatTextNumaric is the older spelling of FlatTextNumeric, still found in old files.
''' </summary>
Public Enum QuestionType
    <Description("COMBO_TEXT")> FlatText = 0
    <Description("COMBO_NUMERIC")> FlatTextNumeric = 1
    <Description("COMBO_NUMERIC")> FlatTextNumaric = 2
    <Description("YES_NO")> YesNo = 3
    <Description("COMBO_SINGLE_CHOICE")> SingleChoice = 4
    <Description("COMBO_MULTICHOICE")> MultiChoice = 5
    <Description("COMBO_DATE")> DateField = 6
    <Description("CHAPTER")> Chapter = 7
    <Description("ENUMERATION")> Enumeration = 8
    <Description("INFOTEXT")> InfoText = 9
End Enum
