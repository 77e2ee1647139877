Option Strict On
Option Explicit On

Imports Microsoft.VisualBasic
Imports Microsoft.Win32
Imports System.IO
Imports System.Xml.Serialization
Imports System.Collections.ObjectModel

Public Class PartnerCSV

    ''' <summary>
    ''' The separator is read once from the CSVCOMMA parameter, with ";" as the default, and both
    ''' writing and reading use it.
    ''' </summary>
    Shared comma As String = DBLayer.ReadParameter("CSVCOMMA", ";")

    ''' <summary>
    ''' Saves the partners to a CSV file, that can be managed in Excel
    ''' </summary>
    Shared Sub SavePartners(Partners As ObservableCollection(Of PartnersModel))
        ' Asks for a target file, suggesting Partners.csv in Documents\Velrifen; cancelling writes
        ' nothing.
        Dim saveFileDialog1 = New SaveFileDialog()
        saveFileDialog1.FileName = "Partners.csv"
        saveFileDialog1.Filter = "CSV |*.csv"
        Dim searchdir = System.Environment.GetFolderPath(Environment.SpecialFolder.Personal) + "\Velrifen\"
        saveFileDialog1.InitialDirectory = searchdir
        Dim result = saveFileDialog1.ShowDialog()

        ' ShowDialog returns a nullable Boolean, so a cancel (False) or Nothing both fail this
        ' test.
        If result = True Then
            Dim path = saveFileDialog1.FileName
            SavePartners(Partners, path)
        End If
    End Sub

    ''' <summary>
    ''' Saves the partners to a CSV file, that can be managed in Excel
    ''' </summary>
    Shared Sub SavePartners(Partners As ObservableCollection(Of PartnersModel), ByVal outputPath As String, Optional ByVal Excel As Boolean = True)
        Try
            ' An empty or null path writes nothing; an existing file is overwritten, because
            ' append is False.
            If Not String.IsNullOrEmpty(outputPath) Then
                Dim partnerString = PartnersToCsv(Partners)
                Using outstream As New StreamWriter(outputPath, False)
                    outstream.Write(partnerString)
                End Using
                If Excel Then
                    Try
                        ' Quoting the path keeps spaces intact for Excel; if Excel cannot start,
                        ' the error is shown but the file stays written.
                        Process.Start("excel", """" & outputPath & """") ' automatically opens Excel if installed
                    Catch ex As Exception
                        MainWindow.QCMsgBox(ex, True)
                    End Try
                End If
            End If
        Catch ex As Exception
            MainWindow.QCMsgBox(ex, True)
        End Try
    End Sub

    ''' <summary>
    ''' Writes a header line, then one line per partner; every field, the last one included, is
    ''' followed by the separator, so each line ends with a separator.
    ''' </summary>
    Private Shared Function PartnersToCsv(Partners As ObservableCollection(Of PartnersModel)) As String
        Dim result As String = String.Empty

        ' The space before PartnerCompany does no harm, since CsvToPartners trims the header names
        ' before matching.
        result = "PartnerId" + comma + " PartnerCompany" + comma + "PartnerName" + comma + "PartnerTitle_str" + comma +
                         "PartnerTelephone" + comma + "PartnerEmail" + comma + "PartnerStatus" + comma + Environment.NewLine

        'Adding Data 
        For Each partner In Partners
            ' Fields are written unquoted, so the values must not contain the separator or a line
            ' break, or the columns shift when the file is read back.
            result += partner.PartnerId + comma
            result += partner.PartnerCompany + comma
            result += partner.PartnerName + comma
            result += partner.PartnerTitle_str + comma
            result += partner.PartnerTelephone + comma
            result += partner.PartnerEmail + comma
            result += partner.PartnerStatus + comma
            result += Environment.NewLine
        Next

        Return result
    End Function

    ''' <summary>
    ''' will create partners from a csv string
    ''' </summary>
    Shared Function CsvToPartners(csv As String) As ObservableCollection(Of PartnersModel)
        ' CChar takes the first character of the separator string.
        Dim separator As Char = CChar(comma)  ' if the string delimit is ; or , (comma) then it can be easily changed here to Char ";"
        Dim partners = New Collections.ObjectModel.ObservableCollection(Of PartnersModel)()
        Dim Allvaluesfound = True
        Dim reader = New StringReader(csv)
        Try
            ' Splits on LF and then strips CR from each line, so files with either CRLF or LF line
            ' endings parse the same way.
            Dim lines = csv.Split(New [Char]() {ControlChars.Lf})
            Dim Line As String = ""
            Line = lines(0).Replace(Convert.ToString(ControlChars.Cr), "")
            Dim headerItems() As String = Line.Split(separator)
            Line = ""
            For I As Integer = 1 To lines.Length - 1 ' first Line are the headers
                Dim L = New PartnersModel()
                Line = lines(I)
                Dim Sline As String = ""
                Line = Line.Replace(Convert.ToString(ControlChars.Cr), "")
                Dim items() As String = Line.Split(separator)
                If Trim(Line) <> "" Then ' a blank line, such as the one after the last row, is no partner
                    ' Header column J is matched with row item J; empty header names, such as the
                    ' one after the trailing separator, are skipped, and a row shorter than the
                    ' header stops at its last item.
                    For J As Integer = 0 To headerItems.Length - 1 ' go through the header array as it is the longest i guess
                        Dim value = Trim(headerItems(J))
                        If value <> "" And value <> ControlChars.Cr Then
                            If J > (items.Length - 1) Then
                                Exit For
                            End If
                            ' When SetValue returns False for a header, the flag turns False and
                            ' is never reset, so parsing stops and only the partners read before
                            ' that row are returned.
                            If Not L.SetValue(value, items(J)) Then
                                Allvaluesfound = False
                                Exit For
                            End If
                        End If
                    Next
                    If Allvaluesfound Then
                        partners.Add(L)
                    Else
                        Exit For
                    End If
                End If
            Next
        Catch ex As Exception
            ' On an exception, the error is shown and the partners parsed so far are still
            ' returned.
            MainWindow.QCMsgBox(ex, True)
        End Try

        Return partners
    End Function

    ''' <summary>
    ''' Open partner(s) from *.csv file
    ''' </summary>
    Public Shared Function LoadCSVPartner() As ObservableCollection(Of PartnersModel)
        Dim openFileDialog1 = New OpenFileDialog()
        openFileDialog1.FileName = "Partners.csv"
        openFileDialog1.Filter = "CSV |*.csv"
        Dim searchdir = System.Environment.GetFolderPath(Environment.SpecialFolder.Personal) + "\Velrifen\"
        openFileDialog1.InitialDirectory = searchdir
        Dim result = openFileDialog1.ShowDialog()
        Try

            If result = True Then
                'create partner from file
                Using sr = New System.IO.StreamReader(openFileDialog1.FileName)
                    Dim sText = sr.ReadToEnd()
                    ' The file is read whole and parsed in one call; the Using block closes the
                    ' reader on return.
                    Return CsvToPartners(sText)
                End Using
            End If
        Catch ex As Exception
            MainWindow.QCMsgBox(ex, True)
        End Try

        ' Reached on cancel or on a read failure, so callers get Nothing here, not an empty
        ' collection.
        Return Nothing
    End Function

End Class
