' Loads partner rows from tbl_partners and passes saves and deletes on to PartnersDBDataParser, as
' shared helpers that keep no state. Each load builds SQL with single quotes in the id doubled,
' runs it through execute_Query, and lets PartnersDBDataParser.DBToPartner turn the recordset into
' PartnersModel objects. Partners can be loaded singly by id, through their link to a survey in
' tbl_survey_partners, or as a list filtered by status.
Imports ADODB
Imports System.Collections.ObjectModel

Public Class PartnersSaveDB

    Public Shared Function SavePartner(ByVal partner As PartnersModel) As String

        Return PartnersDBDataParser.PartnerToDB(partner)
    End Function
    Public Shared Function DeletePartner(ByVal pid As String) As String

        Return PartnersDBDataParser.RemovePartnerFromDB(pid)
    End Function

    ''' <summary>
    ''' Returns the first partner the parser produces for this id. It returns Nothing when the
    ''' parser gives Nothing or an empty collection, so callers must test for Nothing.
    ''' </summary>
    Public Shared Function loadPartner(ByVal pid As String) As PartnersModel
        Dim retur As PartnersModel
        Dim partner As ObservableCollection(Of PartnersModel) = Nothing

        Dim recordset As Recordset = execute_Query("select pID , pCompany,PName,pEMail,pTelephone,pStatus,title,isocode from tbl_partners where pID = '" & Replace(pid, "'", "''") & "'")
        partner = PartnersDBDataParser.DBToPartner(recordset)
        If partner Is Nothing = False AndAlso partner.Count > 0 Then
            retur = partner(0)
        Else
            retur = Nothing
        End If
        Return retur
    End Function
    Public Shared Function loadPartner_not_belong_to_sid(ByVal sid As String) As ObservableCollection(Of PartnersModel)
        Dim retur As ObservableCollection(Of PartnersModel)
        Dim partners As ObservableCollection(Of PartnersModel) = Nothing

        ' Selects only ACTIVE partners that have no row for this survey in tbl_survey_partners,
        ' which are the ones that can still be linked to it.
        Dim recordset As Recordset = execute_Query("select pID , pCompany,PName,pEMail,pTelephone,pStatus,title, isocode from tbl_partners where pStatus = 'ACTIVE' and pID not in( select pID from tbl_survey_partners where sID ='" & Replace(sid, "'", "''") & "')")

        partners = PartnersDBDataParser.DBToPartner(recordset)

        If partners Is Nothing = False Then
            retur = partners
        Else
            retur = Nothing
        End If
        Return retur
    End Function
    Public Shared Function loadPartner_sid(ByVal sid As String) As ObservableCollection(Of PartnersModel)
        Dim retur As ObservableCollection(Of PartnersModel)
        Dim partners As ObservableCollection(Of PartnersModel) = Nothing

        ' Joins the link table so that each partner row also carries its survey link columns (sID,
        ' slstatus, QQGUID). Unlike the other queries, this one does not select isocode.
        Dim recordset As Recordset = execute_Query("SELECT tbl_partners.pID, tbl_partners.pCompany, tbl_partners.PName, tbl_partners.pEMail, tbl_partners.pTelephone, tbl_partners.pStatus, tbl_partners.title, tbl_survey_partners.sID, tbl_survey_partners.slstatus, tbl_survey_partners.QQGUID FROM tbl_survey_partners INNER JOIN tbl_partners ON tbl_survey_partners.pID = tbl_partners.pID WHERE (tbl_survey_partners.sID ='" & Replace(sid, "'", "''") & "');")
        partners = PartnersDBDataParser.DBToPartner(recordset)
        If partners Is Nothing = False Then
            retur = partners
        Else
            retur = Nothing
        End If
        Return retur
    End Function

    Public Shared Function loadPartners() As ObservableCollection(Of PartnersModel)
        ' In the default view deleted partners are hidden and inactive ones are included, because
        ' DELETED=False with INACTIVE=True gives pStatus <> 'DELETED'.
        Return loadPartners(False, True)
    End Function
    Public Shared Function loadPartners(ByVal DELETED As Boolean, ByVal INACTIVE As Boolean) As ObservableCollection(Of PartnersModel)
        Dim s As String = ""

        ' The flags say which statuses to include, and the four blocks cover every combination, so
        ' s is always set. For example, DELETED=True with INACTIVE=False gives pStatus <>
        ' 'INACTIVE', which shows deleted rows and any other status except inactive. With both
        ' False only ACTIVE rows remain, and with both True there is no filter.
        If DELETED = False And INACTIVE = False Then
            s = " where pStatus = 'ACTIVE'"
        End If
        If DELETED = False And INACTIVE = True Then
            s = " where pStatus <> 'DELETED'"
        End If
        If DELETED = True And INACTIVE = True Then
            s = " "
        End If
        If DELETED = True And INACTIVE = False Then
            s = " where pStatus <> 'INACTIVE'"
        End If

        Dim retur As ObservableCollection(Of PartnersModel)
        Dim partner As ObservableCollection(Of PartnersModel) = Nothing

        Dim recordset As Recordset = execute_Query("select pID , pCompany,PName,pEMail,pTelephone,pStatus,title,isocode from tbl_partners " & s & " order by pID")
        partner = PartnersDBDataParser.DBToPartner(recordset)
        If partner Is Nothing = False Then
            retur = partner
        Else
            retur = Nothing
        End If
        Return retur
    End Function

End Class
