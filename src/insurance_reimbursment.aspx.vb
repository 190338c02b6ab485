Imports System.Web.UI
Imports System.Data.SqlClient
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Web
Imports System.IO
Imports System.Web.Mail
Imports System.Security.Cryptography
Imports Cylaza.Mediware.CAS.Domain
Imports Cylaza.Mediware.CAS.Core

''' <summary>
''' Searches bills for insurance reimbursement within a required bill date range, optionally
''' narrowed by patient number, patient name, bill number and bill type, and shows the matches in a
''' paged grid. The search button and grid paging both call SearchPatient. SearchPatient reads the
''' form controls into page fields, validates them, picks one of two InsuranceBLL queries from the
''' Type query string, binds the grid and rewrites some displayed cells. All user feedback is sent
''' as jQuery script blocks registered through the ScriptManager. Page_Load checks the session and,
''' on first load, copies caller details from the request into hidden fields, while Clear resets the
''' form.
''' </summary>
Public Class Insurance_Reimbursment

    Inherits System.Web.UI.Page

    Protected WithEvents ScriptManger1 As Global.System.Web.UI.ScriptManager
    Protected WithEvents UpdateProgess1 As Global.System.Web.UI.UpdateProgress
    Protected WithEvents txtBilldatefrom As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtBilldateTo As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtPatientID As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtPatientName As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtbillno As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtBilltype As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents hdnfrom As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hidUAE As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnhocode As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents btnPatientSearch As Global.System.Web.UI.WebControls.Button
    Protected WithEvents btnClear As Global.System.Web.UI.HtmlControls.HtmlButton
    Protected WithEvents hdnAccntCode As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hidHeight As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents grdPatients As Global.System.Web.UI.WebControls.GridView
    Protected WithEvents SearchListDiv As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents UpdatePanel1 As Global.System.Web.UI.UpdatePanel
    Protected WithEvents hdn_slno As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents frmPatientSearch As Global.System.Web.UI.HtmlControls.HtmlForm

    Dim _grenscript As New GenFunction
    ''' <summary>
    ''' These criteria fields only carry values between the steps of SearchPatient; they are
    ''' reassigned on each search because ASP.NET creates a new page instance for every request.
    ''' </summary>
    Dim billf_date As Date
    Dim billt_date As Date
    Dim pt_no As String
    Dim pt_name As String
    Dim bill_no As String
    Dim bill_type As String
    Dim dis_mode As String

    ''' <summary>
    ''' Column visibility is set after SearchPatient returns, so columns 1 to 12 are shown even when
    ''' the search exits early on a validation warning; column 22 is handled inside SearchPatient
    ''' instead.
    ''' </summary>
    Protected Sub btnPatientSearch_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnPatientSearch.Click
        Try
            ShowMessage("")
            SearchPatient()
            grdPatients.Columns(1).Visible = True
            grdPatients.Columns(2).Visible = True
            grdPatients.Columns(3).Visible = True
            grdPatients.Columns(4).Visible = True
            grdPatients.Columns(5).Visible = True
            grdPatients.Columns(6).Visible = True
            grdPatients.Columns(7).Visible = True
            grdPatients.Columns(8).Visible = True
            grdPatients.Columns(9).Visible = True
            grdPatients.Columns(10).Visible = True
            grdPatients.Columns(11).Visible = True
            grdPatients.Columns(12).Visible = True
        Catch ex As Exception
            ' Failures here are only written to the log file; the user gets no message from this
            ' handler.
            _grenscript.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex)
        End Try
    End Sub
    ''' <summary>
    ''' An empty message clears and hides divMessage; any other text is shown and, unless bAutoHide
    ''' is False, fades out after 6000 ms. The timestamp plus Rnd key gives each call its own block,
    ''' because the ScriptManager ignores a second registration with the same type and key.
    ''' </summary>
    Private Sub ShowMessage(ByVal sMessage As String, Optional ByVal bAutoHide As Boolean = True)
        Dim script As String
        If sMessage = "" Then
            script = "$('#divMessage').html('').hide();"
        Else
            script = "$('#divMessage').html('" & sMessage & "');$('#divMessage').show();"
            If bAutoHide Then
                script += "$('#divMessage').delay(6000).fadeOut('slow');"
            End If
        End If
        ScriptManager.RegisterClientScriptBlock(Me, Me.GetType(), DateTime.Now.ToString("yyyyMMddHHmmss") & Rnd(500), script, True)
    End Sub
    ''' <summary>
    ''' Validates in a fixed order (patient number, name, from date, to date, date order, bill
    ''' number, bill type) and exits at the first failure with a warning, leaving the grid as it
    ''' was. Only after every check passes does it query, bind and post-process the grid.
    ''' </summary>
    Private Sub SearchPatient()

        Dim Insbll As New Cylaza.Mediware.CAS.Domain.InsuranceBLL
        Dim pat As New Cylaza.Mediware.CAS.Domain.PatientBLL
        Dim Settingbll As New Cylaza.Mediware.CAS.Domain.SettingsBLL
        Dim setpageid As New Cylaza.Mediware.CAS.Core.HospitalSettingsDto
        Dim strWhere As String = ""
        Dim dtOutpatientvisit As New DataTable
        Dim objGen As New GenFunction
        Try
            setpageid = Settingbll.GetHospitalSettings()

            If txtPatientID.Value.Trim.Length > 0 Then
                ' The normalised number is written back to both the server control and the client
                ' textbox, so the user sees the form that was actually searched.
                txtPatientID.Value = pat.PatientNumberConvert(txtPatientID.Value.Trim)
                RunScript("$('#txtPatientID').val('" & HttpUtility.JavaScriptStringEncode(txtPatientID.Value) & "')", False)
                pt_no = txtPatientID.Value.Trim
                ' strWhere is only a marker that some criterion was given; it is checked for
                ' emptiness further down and never passed to the query.
                strWhere = "a"
            Else
                pt_no = ""
            End If

            If txtPatientName.Value.Trim.Length > 0 Then
                pt_name = txtPatientName.Value.Trim
                strWhere = "a"
            Else
                pt_name = ""
            End If

            If txtBilldatefrom.Value.Trim.Length > 0 Then
                ' The text must match dd/MM/yyyy exactly; on success ConvertToDate fills
                ' billf_date through its ByRef argument.
                If Not objGen.ConvertToDate(txtBilldatefrom.Value.Trim, billf_date, "dd/MM/yyyy") Then
                    _grenscript.RunScript(Me, "ShowError('Warning','Please enter valid bill from date ');", False)
                    Exit Sub
                Else
                    objGen.ConvertToDate(txtBilldatefrom.Value.Trim, billf_date, "dd/MM/yyyy")
                End If
                strWhere = "a"
            Else
                ' Both dates are mandatory, so a blank from date stops the search here, whatever
                ' other criteria are filled.
                billf_date = Nothing
                txtBilldatefrom.Focus()
                _grenscript.RunScript(Me, "ShowError('Warning','Please enter bill from date ');", False)
                Exit Sub
            End If

            If txtBilldateTo.Value.Trim.Length > 0 Then
                If Not objGen.ConvertToDate(txtBilldateTo.Value.Trim, billt_date, "dd/MM/yyyy") Then
                    _grenscript.RunScript(Me, "ShowError('Warning','Please enter valid bill to date ');", False)
                    Exit Sub
                Else
                    objGen.ConvertToDate(txtBilldateTo.Value.Trim, billt_date, "dd/MM/yyyy")
                End If
                strWhere = "a"
            Else
                billt_date = Nothing
                txtBilldateTo.Focus()
                _grenscript.RunScript(Me, "ShowError('Warning','Please enter bill to date');", False)
                Exit Sub
            End If

            ' Equal dates pass, giving a one-day range; only a from date after the to date is
            ' rejected, and the to date is cleared so the user re-enters it.
            If billf_date > billt_date Then
                txtBilldatefrom.Focus()
                txtBilldateTo.Value = ""
                _grenscript.RunScript(Me, "ShowError('Warning','From date should not be greater than to date');", False)
                Exit Sub
            End If
            If txtbillno.Value.Trim.Length > 0 Then
                bill_no = txtbillno.Value.Trim
                ' Bill numbers are matched as six-digit strings, so "123" becomes "000123"; input
                ' of six or more characters is unchanged. The padded value is written back to the
                ' textbox.
                bill_no = bill_no.PadLeft(6, "0"c)
                txtbillno.Value = bill_no
                strWhere = "a"
            Else
                bill_no = ""
            End If

            ' Each listed item text, including "--Select--", sends the item's SelectedValue; any
            ' other text leaves bill_type unassigned, so Nothing is passed to the query.
            If txtBilltype.SelectedItem.Text = "--Select--" Then
                bill_type = txtBilltype.SelectedValue
                strWhere = "a"
            ElseIf txtBilltype.SelectedItem.Text = "Op direct" Then
                bill_type = txtBilltype.SelectedValue
                strWhere = "a"
            ElseIf txtBilltype.SelectedItem.Text = "Billing" Then
                bill_type = txtBilltype.SelectedValue
                strWhere = "a"
            ElseIf txtBilltype.SelectedItem.Text = "Pharamcy" Then
                bill_type = txtBilltype.SelectedValue
                strWhere = "a"
            ElseIf txtBilltype.SelectedItem.Text = "IP Consolidate" Then
                bill_type = txtBilltype.SelectedValue
                strWhere = "a"
            ElseIf txtBilltype.SelectedItem.Text = "Op Consolidate" Then
                bill_type = txtBilltype.SelectedValue
                strWhere = "a"
            End If

            'trim the extra spaces from the string
            strWhere = strWhere.Trim
            ' Removes a trailing " AND" or " OR" connector, compared case-insensitively, before
            ' the emptiness check.
            If (Right(strWhere.ToUpper, 4) = " AND") Then
                strWhere = strWhere.Substring(0, strWhere.Length - 4)
            ElseIf (Right(strWhere.ToUpper, 3) = " OR") Then
                strWhere = strWhere.Substring(0, strWhere.Length - 3)
            End If

            ' With no criterion the grid is cleared as well, so stale results from an earlier
            ' search are not left on screen.
            If strWhere.Trim.Length = 0 Then
                txtBilldatefrom.Focus()
                _grenscript.RunScript(Me, "ShowError('Warning','Please enter at least one criteria ');", False)
                grdPatients.DataSource = Nothing
                grdPatients.DataBind()
                Exit Sub
            End If
            Dim str_dishosp As String = "N"

            ' A missing Type parameter compares as an empty string in VB, so it takes the first
            ' branch along with any value other than "R". Only "R" uses GetBillDetailsInd.
            If Request.QueryString("Type") <> "R" Then
                dtOutpatientvisit = Insbll.GetBillDetailsIndmode(billf_date, billt_date, pt_no, pt_name, bill_no, bill_type, dis_mode, str_dishosp, "REQ", "All")
            Else
                dtOutpatientvisit = Insbll.GetBillDetailsInd(billf_date, billt_date, pt_no, pt_name, bill_no, "", bill_type, "All")
            End If

            ' An empty result clears the grid, toggles the search panels, shows a warning and runs
            ' the client's checkselect function.
            If IsNothing(dtOutpatientvisit) Or dtOutpatientvisit.Rows.Count = 0 Then
                grdPatients.DataSource = Nothing
                grdPatients.DataBind()
                _grenscript.RunScript(Me, "$('#PatientSearch').show();$('#ColumnDiv').hide();", True)
                _grenscript.RunScript(Me, "$('#SearchListDiv').hide();", True)
                _grenscript.RunScript(Me, "ShowError('Warning','No patient found in given criteria');", False)
                _grenscript.RunScript(Me, "checkselect();", True)
                Exit Sub
            End If
            ' hidHeight lets the client set rows per page: "15" gives 15 rows, while blank,
            ' non-numeric or values of 1 or less make Val return at most 1 and keep the existing
            ' PageSize.
            If Val(hidHeight.Value) > 1 Then
                grdPatients.PageSize = CInt(Val(hidHeight.Value))
            End If
            grdPatients.DataSource = dtOutpatientvisit
            grdPatients.DataBind()
            Dim kj As Integer
            ' Rows holds only the rows of the current page, so this rewrite runs again on every
            ' page change because paging calls SearchPatient and rebinds. Cell 6 bill-type codes
            ' are replaced with readable names, and unknown codes are left as they are.
            For kj = 0 To grdPatients.Rows.Count - 1
                ''Coloumns refer grdpatient coloumns.
                If grdPatients.Rows(kj).Cells(6).Text = "OPC" Then
                    grdPatients.Rows(kj).Cells(6).Text = "OP Consolidate"
                ElseIf grdPatients.Rows(kj).Cells(6).Text = "IPC" Then
                    grdPatients.Rows(kj).Cells(6).Text = "IP Consolidate"
                ElseIf grdPatients.Rows(kj).Cells(6).Text = "BIL" Then
                    grdPatients.Rows(kj).Cells(6).Text = "Billing"
                ElseIf grdPatients.Rows(kj).Cells(6).Text = "PBL" Then
                    grdPatients.Rows(kj).Cells(6).Text = "Pharmacy"
                ElseIf grdPatients.Rows(kj).Cells(6).Text = "RPC" Then
                    grdPatients.Rows(kj).Cells(6).Text = "OP Direct"
                End If
                ' The amount in cell 7 is shown with two decimals: "1234.5" becomes "1234.50", and
                ' text Val cannot read as a number becomes "0.00".
                grdPatients.Rows(kj).Cells(7).Text = Format(Val(grdPatients.Rows(kj).Cells(7).Text), "#0.00")
            Next
            Dim dtopc As New DataTable
            Dim regbll As New Cylaza.Mediware.CAS.Domain.RegistrationBLL
            ' Column 22 is made visible only when the first row of Getauthright has opc_newregtype
            ' "U"; otherwise it keeps the visibility set in markup or view state.
            dtopc = regbll.Getauthright()
            If dtopc.Rows.Count > 0 Then
                If dtopc.Rows(0)("opc_newregtype").ToString() = "U" Then
                    If grdPatients.Columns.Count > 0 Then
                        grdPatients.Columns(22).Visible = True
                    End If
                End If
            End If
            _grenscript.RunScript(Me, "$('#PatientSearch').show();$('#divdemmy').show(); $('#imgViewSearch').show();", True)
            _grenscript.RunScript(Me, "$('#SearchListDiv').show();", True)
        Catch ex As Exception
            ' Any failure during the search is logged, clears the grid and shows a generic error
            ' instead of the exception text.
            _grenscript.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex)
            grdPatients.DataSource = Nothing
            grdPatients.DataBind()
            _grenscript.RunScript(Me, "ShowError('Error','The search failed, please try again');", False)
        Finally
            dtOutpatientvisit.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Passing addScriptTag as True wraps the script in document.ready so it runs after the DOM
    ''' loads. Keys are built as in ShowMessage so that repeated calls in one request are not
    ''' dropped.
    ''' </summary>
    Private Sub RunScript(ByVal Script As String, Optional ByVal addScriptTag As Boolean = False)
        If addScriptTag Then
            Script = "$(document).ready(function() {   " & Script & "});"
        End If
        ScriptManager.RegisterClientScriptBlock(Me, Me.GetType(), DateTime.Now.ToString("yyyyMMddHHmmss") & Rnd(1500), Script, True)
    End Sub
    ''' <summary>
    ''' Resets every filter and selects the first bill type item, which ShowMessage-free searches
    ''' treat like any other listed item; the hidden fields and grid page index are left as they
    ''' are.
    ''' </summary>
    Protected Sub btnClear_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnClear.ServerClick
        grdPatients.DataSource = Nothing
        grdPatients.DataBind()
        txtPatientID.Value = ""
        txtPatientName.Value = ""
        txtBilldatefrom.Value = ""
        txtBilldateTo.Value = ""
        txtbillno.Value = ""
        txtBilltype.SelectedIndex = 0
        txtBilldatefrom.Focus()
        RunScript(" $('#DivPatInfo').fadeOut(1000);", False)
        RunScript(" $('#divdemmy').hide();", False)
    End Sub
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            ' CheckSession runs on every request, postbacks included, before any other work.
            _grenscript.CheckSession()
            If Not IsPostBack Then
                _grenscript.RunScript(Me, "$('#imgViewSearch').hide();", True)
                Dim salutebll As New Cylaza.Mediware.CAS.Domain.SalutationBLL
                Dim dt As DataTable


                dt = salutebll.RetrieveAsDt()


                ' Request looks up the name across query string, form, cookies and server
                ' variables. The caller and HoCode are kept only for the listed sources when
                ' HoCode is non-empty; otherwise the hidden fields keep their markup values.
                If Request("from") = "advance" And Request("HoCode") <> "" Then

                    hdnfrom.Value = Request("from")
                    hdnhocode.Value = Request("HoCode")
                End If

                If Request("from") = "chartissue" And Request("HoCode") <> "" Then

                    hdnfrom.Value = Request("from")
                    hdnhocode.Value = Request("HoCode")
                End If

                If Request("from") = "visitregsearch" And Request("HoCode") <> "" Then
                    hdnfrom.Value = Request("from")
                    hdnhocode.Value = Request("HoCode")
                End If

                If Request("from") = "registration" And Request("HoCode") <> "" Then
                    hdnfrom.Value = Request("from")
                    hdnhocode.Value = Request("HoCode")
                End If

                If Request("from") = "CARegistration" And Request("HoCode") <> "" Then

                    hdnfrom.Value = Request("from")
                    hdnhocode.Value = Request("HoCode")
                End If
                If Request("from") = "consolsearch" And Request("HoCode") <> "" Then
                    hdnfrom.Value = Request("from")
                    hdnhocode.Value = Request("HoCode")
                End If
            End If
        Catch ex As Exception
            _grenscript.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex)
        End Try
    End Sub
    ''' <summary>
    ''' The new index must be set before SearchPatient rebinds. Because the whole search reruns from
    ''' the posted controls, a validation failure at this point leaves the grid on its old page.
    ''' </summary>
    Protected Sub grdPatients_PageIndexChanging(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewPageEventArgs) Handles grdPatients.PageIndexChanging
        grdPatients.PageIndex = e.NewPageIndex
        SearchPatient()
    End Sub
    Protected Sub grdPatients_RowDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles grdPatients.RowDataBound

    End Sub
End Class
