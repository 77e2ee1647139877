' Moves partner records between PartnersModel objects and tbl_partners. PartnerToDB saves one
' partner: it gives the partner max(ID)+1 when it has no id, then chooses insert or update by
' counting the rows with that pID. All its SQL runs through DBLayer, with SqlQuote applied to the
' text values. DBToSPartner reads an open recordset row by row into SurveyPartnersModel wrappers,
' and DBToPartner reuses it and keeps only the partners.
Imports ADODB
Imports System.Collections.ObjectModel

Public Class PartnersDBDataParser

    ''' <summary>
    ''' Returns "" on success and a short message when the insert or update fails. An exception is
    ''' shown in a message box and then also ends in the "" return.
    ''' </summary>
    Public Shared Function PartnerToDB(ByVal partner As PartnersModel) As String
        Dim ret As String
        ret = ""
        Dim success As Boolean
        Dim myID As String
        Try
            If MainWindow.Nz(partner.PartnerId.ToString, "") = "" Then
                ' max(ID) comes back from LookUpQuery as text and is converted for the addition,
                ' so a table whose highest ID is 41 gives the new partner 42.
                myID = DBLayer.LookUpQuery("select max(ID) from tbl_partners")
                partner.PartnerId = myID + 1
            End If
            ' countQuery gives -2 on error, which is not 0, so a failed count takes the update
            ' branch.
            If DBLayer.countQuery("select * from tbl_partners where pID = '" & DBLayer.SqlQuote(partner.PartnerId.ToString) & "'") = 0 Then
                ' PartnerTitle.ToString writes the member name, M, F or C, which DBToSPartner maps
                ' back.
                success = DBLayer.execute_Command("insert into tbl_partners (pID, pCompany, pName, pEMail, pTelephone, pStatus, title, isocode) values(" &
                            "'" & DBLayer.SqlQuote(partner.PartnerId.ToString) & "'," &
                            "'" & DBLayer.SqlQuote(partner.PartnerCompany) & "'," &
                            "'" & DBLayer.SqlQuote(partner.PartnerName) & "'," &
                            "'" & DBLayer.SqlQuote(partner.PartnerEmail) & "'," &
                            "'" & DBLayer.SqlQuote(partner.PartnerTelephone) & "'," &
                            "'" & DBLayer.SqlQuote(partner.PartnerStatus) & "'," &
                            "'" & partner.PartnerTitle.ToString & "'," &
                            "'" & DBLayer.SqlQuote(partner.language.ToString) & "')")
                If Not success Then
                    Return "insert failed"
                End If
            Else
                ' Every column of the row matched by pID is rewritten. A Nothing property goes in
                ' as an empty '' literal, both here and in the insert, so it replaces the stored
                ' value instead of leaving it alone.
                success = DBLayer.execute_Command("update tbl_partners set pID = '" & DBLayer.SqlQuote(partner.PartnerId.ToString) & "' " &
                            ", pCompany='" & DBLayer.SqlQuote(partner.PartnerCompany) & "'" &
                            ",pName ='" & DBLayer.SqlQuote(partner.PartnerName) & "'" &
                            ",pEMail='" & DBLayer.SqlQuote(partner.PartnerEmail) & "'" &
                            ",pTelephone='" & DBLayer.SqlQuote(partner.PartnerTelephone) & "'" &
                            ",pStatus='" & DBLayer.SqlQuote(partner.PartnerStatus) & "'" &
                            ",title='" & partner.PartnerTitle.ToString & "'" &
                            ",isocode='" & DBLayer.SqlQuote(partner.language.ToString) & "' " &
                            " where pID = '" & DBLayer.SqlQuote(partner.PartnerId.ToString) & "' ")
                If Not success Then
                    Return "update failed"
                End If
            End If
        Catch ex As Exception
            MainWindow.QCMsgBox(ex, True)
        End Try
        Return ret
    End Function

    ''' <summary>
    ''' QQGUID and slstatus are read by DBToSPartner and then dropped, keeping only the partner of
    ''' each wrapper.
    ''' </summary>
    Public Shared Function DBToPartner(ByVal rs As ADODB.Recordset) As ObservableCollection(Of PartnersModel)
        Dim partners As New ObservableCollection(Of PartnersModel)
        Dim spartners As ObservableCollection(Of SurveyPartnersModel)
        spartners = DBToSPartner(rs)
        For Each sp As SurveyPartnersModel In spartners
            partners.Add(sp.partner)
        Next

        Return partners
    End Function

    ''' <summary>
    ''' Reads from the recordset's current position up to EOF and leaves it at EOF; a Nothing
    ''' recordset gives an empty collection. If a row fails, the error is shown and the partners
    ''' read before that row are returned.
    ''' </summary>
    Public Shared Function DBToSPartner(ByVal rs As ADODB.Recordset) As ObservableCollection(Of SurveyPartnersModel)
        Dim partners As New ObservableCollection(Of SurveyPartnersModel)
        Try
            If Not rs Is Nothing Then

                While Not rs.EOF

                    Dim partner As PartnersModel
                    Dim sp As SurveyPartnersModel
                    sp = New SurveyPartnersModel
                    partner = New PartnersModel
                    ' A NULL pID gives an empty id, since the text of DBNull is empty, whereas
                    ' NULLs in the other columns leave the property unset.
                    partner.PartnerId = (rs.Fields("pID").Value).ToString
                    If Not rs.Fields("pCompany").Value Is System.DBNull.Value Then
                        partner.PartnerCompany = rs.Fields("pCompany").Value
                    End If
                    If Not rs.Fields("pName").Value Is System.DBNull.Value Then
                        partner.PartnerName = rs.Fields("pName").Value
                    End If
                    If Not rs.Fields("pEMail").Value Is System.DBNull.Value Then
                        partner.PartnerEmail = rs.Fields("pEMail").Value
                    End If
                    If Not rs.Fields("pTelephone").Value Is System.DBNull.Value Then
                        partner.PartnerTelephone = rs.Fields("pTelephone").Value
                    End If
                    If Not rs.Fields("pStatus").Value Is System.DBNull.Value Then
                        partner.PartnerStatus = rs.Fields("pStatus").Value
                    End If
                    If Not rs.Fields("isocode").Value Is System.DBNull.Value Then
                        partner.language = rs.Fields("isocode").Value
                    End If
                    ' When the recordset lacks QQGUID, the lookup throws before slstatus is tried,
                    ' so slstatus stays unset even if that column exists.
                    Try
                        If Not rs.Fields("QQGUID").Value Is System.DBNull.Value Then
                            sp.QQGUID = rs.Fields("QQGUID").Value
                        End If
                        If Not rs.Fields("slstatus").Value Is System.DBNull.Value Then
                            sp.slstatus = rs.Fields("slstatus").Value
                        End If
                    Catch ex As Exception
                        'partners.add wird auch ohne die Exception ausgeführt
                    End Try


                    ' Only M, F and C are mapped, matching the names PartnerToDB writes; any other
                    ' value leaves the model's default title.
                    If Not rs.Fields("title").Value Is System.DBNull.Value Then
                        Select Case rs.Fields("title").Value
                            Case "M"
                                partner.PartnerTitle = PartnerTitle.M
                            Case "F"
                                partner.PartnerTitle = PartnerTitle.F
                            Case "C"
                                partner.PartnerTitle = PartnerTitle.C
                        End Select
                    End If

                    ' All fields are already copied at this point, so advancing before the wrapper
                    ' is filled loses nothing, and without this call the loop would never reach
                    ' EOF.
                    rs.MoveNext()

                    sp.partner = partner
                    partners.Add(sp)
                End While
            End If
        Catch ex As Exception
            MainWindow.QCMsgBox(ex, True)
        End Try

        Return partners
    End Function

    ''' <summary>
    ''' The delete's outcome is not passed on: the return value is always "", and a failure is
    ''' reported only by execute_Command itself.
    ''' </summary>
    Shared Function RemovePartnerFromDB(ByVal pID As String) As String
        Dim success As Boolean
        success = DBLayer.execute_Command(" delete from tbl_partners " &
                        "    where pID = '" & DBLayer.SqlQuote(pID) & "' ")
        Return ""
    End Function


End Class
