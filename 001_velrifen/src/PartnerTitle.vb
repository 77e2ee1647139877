Imports System.ComponentModel

''' <summary>
''' A partner's title. M, F and C are what tbl_partners.title stores; MALE, FEMALE and COMPANY
''' name the same values for the title list.
''' </summary>
Public Enum PartnerTitle
    <Description("MALE")> M = 0
    <Description("FEMALE")> F = 1
    <Description("COMPANY")> C = 2
    <Description("MALE")> MALE = M
    <Description("FEMALE")> FEMALE = F
    <Description("COMPANY")> COMPANY = C
End Enum
