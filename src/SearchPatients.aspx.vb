' Serves a patient search page: the user fills any mix of ten search fields, or arrives with
' SearchBy and SearchValue query parameters, and matching patients are listed in a paged grid.
' Every search path, whether first load, the search button or a page change, goes through
' SearchPatient. SearchPatient builds a Criteria from the non-empty fields, queries PatientBLL,
' adds a photo path column and binds the grid. Status text and client-side show/hide effects go to
' the browser as registered scripts through ShowMessage and RunScript.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Web
Imports System.Data
Imports System.Web.SessionState

Imports Cylaza.Sysatro.CAS.Core
Imports Cylaza.Sysatro.CAS.Domain

''' <summary>
''' Implementing IRequiresSessionState tells ASP.NET this page needs read/write access to session
''' state, which the CheckSession call in Page_Load relies on.
''' </summary>
Public Class OP_SearchPatients
    Inherits Page
    Implements IRequiresSessionState

    ''' <summary>
    ''' Shared helper used by Page_Load's error logging and the button handlers; SearchPatient and
    ''' grdPatients_RowDataBound declare their own local GenFunction that hides this field.
    ''' </summary>
    Private _genFun As New GenFunction
    ''' <summary>
    ''' These controls are wired by ID from the page markup; the ID txtSearchPatientID is also
    ''' targeted by the jQuery script that SearchPatient registers.
    ''' </summary>
    Protected WithEvents txtSearchPatientID As HtmlInputText
    Protected WithEvents txtSearchMobile As HtmlInputText
    Protected WithEvents txtSearchFullName As HtmlInputText
    Protected WithEvents txtAddress As HtmlInputText
    Protected WithEvents txtSearchGender As HtmlInputText
    Protected WithEvents txtSearchDOB As HtmlInputText
    Protected WithEvents txtSearchEmail As HtmlInputText
    Protected WithEvents txtSearchNationality As HtmlInputText
    Protected WithEvents txtSearchNationalID As HtmlInputText
    Protected WithEvents txtSearchServiceNum As HtmlInputText
    Protected WithEvents btnSearch As HtmlButton
    Protected WithEvents btnClear As HtmlButton
    Protected WithEvents UpdatePanel1 As UpdatePanel
    Protected WithEvents AppSearch As HtmlGenericControl
    Protected WithEvents divLoadMessage As UpdateProgress
    Protected WithEvents hfBrPatientID As HiddenField
    Protected WithEvents grdPatients As GridView
    Protected WithEvents SearchListDiv As HtmlGenericControl
    Protected WithEvents UpdatePanel2 As UpdatePanel
    Protected WithEvents trSum As HtmlTableRow
    Protected WithEvents upPrint As UpdatePanel

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        Dim _gFun As New GenFunction

        ' check if session is valid
        _gFun.CheckSession()

        ' The search runs only on the first request; on postbacks the button and paging handlers
        ' run it instead.
        If Not IsPostBack Then

            Dim obBllDoctor As New DoctorBLL
            Dim obBllAppointment As New AppointmentBLL
            Dim obBllSchedule As New ScheduleBLL
            Dim dtDoctors As New DataTable
            Dim dtAppointments As New DataTable
            Dim obBllSpeciality As New SpecialityBLL
            Dim Criteria As New Criteria
            Dim obbllSalutation As New SalutationBLL
            Try
                ' A missing SearchBy parameter is Nothing, which VB compares as equal to "", so it
                ' takes the Else branch and just focuses the patient ID field.
                If Request("SearchBy") <> "" Then
                    Select Case Request("SearchBy").ToLower().Trim
                        Case "patient id"
                            txtSearchPatientID.Focus()
                            ' If SearchValue is absent, ToUpper throws, and the Catch below logs
                            ' it and redirects to the error page.
                            txtSearchPatientID.Value = Request("SearchValue").ToUpper
                        Case "mobile"
                            txtSearchMobile.Focus()
                            txtSearchMobile.Value = Request("SearchValue").ToUpper
                        Case "patient name"
                            txtSearchFullName.Focus()
                            txtSearchFullName.Value = Request("SearchValue").ToUpper
                        Case "dob"
                            txtSearchDOB.Focus()
                            txtSearchDOB.Value = Request("SearchValue").ToUpper
                        Case "email"
                            txtSearchEmail.Focus()
                            txtSearchEmail.Value = Request("SearchValue").ToUpper
                        Case "nationality"
                            txtSearchNationality.Focus()
                            txtSearchNationality.Value = Request("SearchValue").ToUpper
                        Case "gender"
                            txtSearchGender.Focus()
                            txtSearchGender.Value = Request("SearchValue").ToUpper
                        ' An unknown SearchBy fills no field, so the search below finds no
                        ' criteria and shows the "Give atleast one criteria" message.
                        Case Else
                            txtSearchPatientID.Focus()
                    End Select
                    ShowMessage("")
                    SearchPatient()
                Else
                    txtSearchPatientID.Focus()
                End If
                AppSearch.Visible = True

            Catch ex As Exception
                _genFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , " & "Exception: " & ex.Message & _
                                  " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
                ' A failed load leaves the page entirely, unlike a failed search, which only shows
                ' a message.
                Response.Redirect("ErrorForm.aspx?Message=Failed to Load Search Appointment Details.")
            Finally
                dtDoctors.Dispose()
                dtAppointments.Dispose()
            End Try
        End If
    End Sub

    Protected Sub btnSearch_ServerClick(ByVal sender As Object, ByVal e As EventArgs) Handles btnSearch.ServerClick
        ShowMessage("")
        SearchPatient()
        ' Hides the menu selector and doctor panel in the browser after each search.
        _genFun.RunScript(Me, " $('#imgMenuSelector').css('display', 'none');", True)
        _genFun.RunScript(Me, "  $('#doctor').css('display', 'none');", True)
    End Sub

    ''' <summary>
    ''' Empties all ten search inputs and hides the result list both server-side (Visible False
    ''' stops it rendering) and by style.
    ''' </summary>
    Protected Sub btnClear_ServerClick(ByVal sender As Object, ByVal e As EventArgs) Handles btnClear.ServerClick
        txtSearchDOB.Value = ""
        txtSearchEmail.Value = ""
        txtSearchFullName.Value = ""
        txtSearchGender.Value = ""
        txtSearchMobile.Value = ""
        txtSearchNationality.Value = ""
        txtSearchPatientID.Value = ""
        txtSearchServiceNum.Value = ""
        txtSearchNationalID.Value = ""
        txtAddress.Value = ""
        SearchListDiv.Visible = False
        SearchListDiv.Style("Display") = "none"
        txtSearchPatientID.Focus()
        RunScript(" $('#DivPatInfo').fadeOut(1000);")
        _genFun.RunScript(Me, " $('#imgMenuSelector').css('display', 'none');", True)
        _genFun.RunScript(Me, "  $('#doctor').css('display', 'none');", True)
    End Sub

    Protected Sub grdPatients_PageIndexChanging(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewPageEventArgs) Handles grdPatients.PageIndexChanging
        ' GridView keeps no data source between postbacks, so the new page index is set first and
        ' the query is rerun from the current field values.
        grdPatients.PageIndex = e.NewPageIndex
        SearchPatient()
    End Sub

#Region "Methods"

    ''' <summary>
    ''' An empty message clears and hides divMessage. Otherwise the text is shown and, unless
    ''' bAutoHide is False, fades out after 6000 ms.
    ''' </summary>
    Private Sub ShowMessage(ByVal sMessage As String, Optional ByVal bAutoHide As Boolean = True)
        Dim sMsg As String
        If sMessage = "" Then
            sMsg = "$('#divMessage').html('').hide();"
        Else
            sMsg = "$('#divMessage').html('" & sMessage & "');" & "$('#divMessage').show();"
            If bAutoHide = True Then
                sMsg = sMsg & "$('#divMessage').delay(6000).fadeOut('slow');"
            End If
        End If
        ' ScriptManager ignores a second script with the same type and key, so the key adds a
        ' random number to the timestamp to keep two messages in the same second from colliding.
        ScriptManager.RegisterStartupScript(Me, Me.GetType(), DateTime.Now.ToString("yyyyMMddHHmmss") & CStr(Rnd(500)), sMsg, True)
    End Sub

    Private Sub SearchPatient()
        Dim obbPatient As New PatientBLL
        Dim obbSettings As New SettingsBLL
        Dim dtHosSettings As New HospitalSettingsDto
        Dim Criteria As New Criteria
        Dim dtPatients As New DataTable
        Dim _genFun As New GenFunction

        Try

            ' Settings are read before the criteria are built because WebImagePath is needed for
            ' the photo column.
            dtHosSettings = obbSettings.GetHospitalSettings()

            Criteria.Clear()

            ' Adding Search Criteria
            If (txtSearchPatientID.Value.Trim.Length > 0) Then
                Dim PatBLL As New PatientBLL
                ' The typed patient number is normalised by PatientNumberConvert and written back,
                ' and the browser field is updated by script, because in an async postback the
                ' input may not be redrawn.
                txtSearchPatientID.Value = PatBLL.PatientNumberConvert(txtSearchPatientID.Value.Trim)
                RunScript("$('#txtSearchPatientID').val('" & HttpUtility.JavaScriptStringEncode(txtSearchPatientID.Value) & "');")
                ' Patient number, gender and date of birth match exactly, while the other fields
                ' use LIKE; every criterion is joined with AND.
                Criteria.Add("PtNo", "=", txtSearchPatientID.Value.Trim(), "AND")
            End If
            If (txtSearchMobile.Value.Trim.Length > 0) Then
                ' Apostrophes are stripped and the stripped text is written back, so the field
                ' shows exactly what was searched.
                txtSearchMobile.Value = txtSearchMobile.Value.Replace("'", "")
                Criteria.Add("PtMobile", "LIKE", txtSearchMobile.Value.Trim(), "AND")
            End If
            If (txtSearchFullName.Value.Trim.Length > 0) Then
                txtSearchFullName.Value = txtSearchFullName.Value.Replace("'", "")
                Criteria.Add("PtFullName", "LIKE", txtSearchFullName.Value.Trim(), "AND")
            End If
            If (txtSearchGender.Value.Trim.Length > 0) Then
                txtSearchGender.Value = txtSearchGender.Value.Replace("'", "")
                Criteria.Add("PtGender", "=", txtSearchGender.Value.Trim().ToUpper(), "AND")
            End If
            Dim datDOB As DateTime
            If (txtSearchDOB.Value.Trim.Length > 0) Then
                ' The date must be day-first: "05/03/1990" matches 5 March 1990, but "1990-03-05"
                ' fails and the search stops before any query, with the grid emptied.
                If (_genFun.ConvertToDate(txtSearchDOB.Value, datDOB, "dd/MM/yyyy")) Then
                    Criteria.Add("PtDOB", "=", datDOB, "AND")
                Else
                    grdPatients.DataSource = Nothing
                    grdPatients.DataBind()
                    txtSearchDOB.Focus()
                    SearchListDiv.Style("Display") = "none"
                    ShowMessage("Invalid Date Format")
                    Exit Sub
                End If
            End If

            If (txtSearchEmail.Value.Trim.Length > 0) Then
                txtSearchEmail.Value = txtSearchEmail.Value.Replace("'", "")
                Criteria.Add("PtEmail", "LIKE", txtSearchEmail.Value.Trim(), "AND")
            End If

            If (txtSearchNationality.Value.Trim.Length > 0) Then
                txtSearchNationality.Value = txtSearchNationality.Value.Replace("'", "")
                Criteria.Add("PtNationality", "LIKE", txtSearchNationality.Value.Trim(), "AND")
            End If

            If (txtSearchNationalID.Value.Trim.Length > 0) Then
                txtSearchNationalID.Value = txtSearchNationalID.Value.Replace("'", "")
                Criteria.Add("PtNationalId", "like", txtSearchNationalID.Value.Trim(), "and")
            End If

            If (txtSearchServiceNum.Value.Trim.Length > 0) Then
                txtSearchServiceNum.Value = txtSearchServiceNum.Value.Replace("'", "")
                Criteria.Add("PtServiceNo", "like", txtSearchServiceNum.Value.Trim(), "and")
            End If
            ' Unlike the other text fields, the address keeps its apostrophes.
            If (txtAddress.Value.Trim.Length > 0) Then

                Criteria.Add("PtAddress", "like", txtAddress.Value.Trim(), "and")
            End If

            ' With every field blank, no query is made: the grid is emptied, the list hidden and
            ' the user asked for a criterion.
            If (Criteria.Count() = 0) Then
                SearchListDiv.Visible = True
                SearchListDiv.Style("Display") = "block"
                ShowMessage("Give atleast one criteria")
                txtSearchPatientID.Focus()
                grdPatients.DataSource = Nothing
                grdPatients.DataBind()
                SearchListDiv.Style("Display") = "none"
                RunScript(" $('#DivPatInfo').fadeOut(1000);")
                Exit Sub
            End If
            dtPatients = obbPatient.RetrieveAsDt(Criteria, "", "")


            Dim PhotoColumn As New DataColumn
            PhotoColumn.ColumnName = "Photo"
            ' A column with a DefaultValue fills every existing row when added, so each patient
            ' row carries the same folder path. If WebImagePath were "/img", each Photo cell would
            ' read "/img/PatientPhoto/".
            PhotoColumn.DefaultValue = dtHosSettings.WebImagePath & "/PatientPhoto/"
            dtPatients.Columns.Add(PhotoColumn)

            ' The Photo column is added before this check, so an empty result still has it, but
            ' the grid is unbound and the list hidden.
            If dtPatients.Rows.Count = 0 Then
                grdPatients.DataSource = Nothing
                grdPatients.DataBind()
                SearchListDiv.Visible = False
                ShowMessage("No patient found in given criteria")
                SearchListDiv.Style("Display") = "none"
            Else
                grdPatients.DataSource = dtPatients
                grdPatients.DataBind()
                grdPatients.Style("Display") = "block"
                SearchListDiv.Visible = True
                SearchListDiv.Style("Display") = "block"
                RunScript(" $('#DivPatInfo').fadeOut(1000);")
            End If
            ' Runs after both the found and not-found branches, but not after the early exits
            ' above.
            RunScript("  $('#imgMenuSelector').hide(); $('#doctor').css('display', 'none');")

        Catch ex As Exception
            ' A failure during the search is logged and the user is told the search failed.
            _genFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , " & "Exception: " & ex.Message & _
                              " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
            ShowMessage("Failed to Search Patient Details.")
            dtPatients.Dispose()
        End Try
    End Sub

    Private Sub RunScript(ByVal Script As String)
        ' Registered as a client script block rather than a startup script, and keyed by a new
        ' GUID so every call is emitted even within the same second.
        ScriptManager.RegisterClientScriptBlock(Me, Me.GetType(), DateTime.Now.ToString("yyyyMMddHHmmss") & Guid.NewGuid().ToString("N"), Script, True)
    End Sub

    Protected Sub grdPatients_RowDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles grdPatients.RowDataBound
        Dim _genFun As New GenFunction
        ' Header, footer and pager rows are skipped; only data rows carry the date in cell 4.
        If e.Row.RowType = DataControlRowType.DataRow Then
            ' GridView renders an empty or null cell as "&nbsp;", and CDate would throw on it, so
            ' those cells keep their blank text.
            If e.Row.Cells(4).Text <> "&nbsp;" Then
                ' CDate parses the bound text under the current culture and GetDateString rewrites
                ' it day-first. For example, "3/5/1990 12:00:00 AM" under a US culture becomes
                ' "05/03/1990".
                e.Row.Cells(4).Text = _genFun.GetDateString(CDate(e.Row.Cells(4).Text), "dd/MM/yyyy")
            End If
        End If
    End Sub

#End Region

End Class
