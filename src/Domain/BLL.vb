Namespace Cylaza.Mediware.CAS.Domain

    ' Opens the connection "cas" of web.config and fills a DataTable from a query and its parameters (name, value, name, value ...).
    Friend Module DataAccess
        Friend Function GetTable(ByVal sql As String, ByVal ParamArray nameValues() As Object) As DataTable
            Dim dt As New DataTable
            ' Each call opens and disposes its own connection and command, so no connection is
            ' held between calls.
            Using con As New SqliteConnection(ConfigurationManager.ConnectionStrings("cas").ConnectionString)
                Using cmd As New SqliteCommand(sql, con)
                    For i As Integer = 0 To nameValues.Length - 1 Step 2
                        cmd.Parameters.AddWithValue(nameValues(i), nameValues(i + 1))
                    Next
                    Using da As New SqliteDataAdapter(cmd)
                        da.Fill(dt)
                    End Using
                End Using
            End Using
            Return dt
        End Function
    End Module

    Public Class SettingsBLL
        Public Function GetHospitalSettings() As Core.HospitalSettingsDto
            ' Only the first row of hospital_settings is read. If the table has no row, Rows(0)
            ' throws instead of giving defaults.
            Dim row As DataRow = GetTable("SELECT pt_prefix, pt_length FROM hospital_settings").Rows(0)
            Return New Core.HospitalSettingsDto With {.PatientPrefix = row("pt_prefix").ToString(), .PatientNumberLength = CInt(row("pt_length"))}
        End Function
    End Class

    Public Class PatientBLL
        ' Digits become the stored number: prefix and digits padded to the length of the hospital settings.
        Public Function PatientNumberConvert(ByVal sPatientNo As String) As String
            ' Input made only of digits counts as a bare number. An empty string also passes this
            ' test, because All is true when there are no characters.
            If sPatientNo.All(AddressOf Char.IsDigit) Then
                ' The settings are queried from the database on every call and are not cached.
                Dim settings As Core.HospitalSettingsDto = New SettingsBLL().GetHospitalSettings()
                ' For example, with prefix "P" and length 6, "12" becomes "P000012". PadLeft never
                ' cuts, so a number longer than the length keeps all its digits.
                Return settings.PatientPrefix & sPatientNo.PadLeft(settings.PatientNumberLength, "0"c)
            End If
            ' Any other input is treated as an already formed number and is only upper-cased, so
            ' "p000012" becomes "P000012".
            Return sPatientNo.ToUpper()
        End Function
    End Class

    Public Class RegistrationBLL
        Public Function Getauthright() As DataTable
            Return GetTable("SELECT opc_newregtype FROM auth_right")
        End Function
    End Class

    Public Class SalutationBLL
        Public Function RetrieveAsDt() As DataTable
            ' Rows are ordered by code, so the list comes back in the same order each time.
            Return GetTable("SELECT sal_code, sal_name FROM salutation ORDER BY sal_code")
        End Function
    End Class

    Public Class InsuranceBLL
        ' An empty filter (and insurer "All") filters nothing.
        Private Const BillSql As String = "SELECT b.sl_no, b.bill_no, strftime('%d/%m/%Y', b.bill_date) AS bill_date, b.pt_no, p.pt_name, i.ins_name," &
            " b.bill_type, b.bill_amount, b.claim_amount, b.approved_amount, b.policy_no, b.req_status, strftime('%d/%m/%Y', b.req_date) AS req_date," &
            " b.ins_code, b.ho_code, b.acnt_code, p.sal_code, s.sal_name, b.visit_no, b.dis_mode, b.dis_hosp, b.claim_no, p.uhid" &
            " FROM bill b JOIN patient p ON p.pt_no = b.pt_no LEFT JOIN insurer i ON i.ins_code = b.ins_code LEFT JOIN salutation s ON s.sal_code = p.sal_code" &
            " WHERE b.bill_date BETWEEN @from AND @to AND (@pt_no = '' OR b.pt_no = @pt_no) AND instr(lower(p.pt_name), lower(@pt_name)) > 0" &
            " AND (@bill_no = '' OR b.bill_no = @bill_no) AND (@bill_type = '' OR b.bill_type = @bill_type) AND (@dis_mode = '' OR b.dis_mode = @dis_mode)" &
            " AND (@dis_hosp = '' OR b.dis_hosp = @dis_hosp) AND (@status = '' OR b.req_status = @status) AND (@insurer IN ('', 'All') OR b.ins_code = @insurer)" &
            " ORDER BY b.bill_date, b.sl_no"

        Public Function GetBillDetailsIndmode(ByVal fromDate As Date, ByVal toDate As Date, ByVal ptNo As String, ByVal ptName As String, ByVal billNo As String, ByVal billType As String, ByVal disMode As String, ByVal disHosp As String, ByVal status As String, ByVal insurer As String) As DataTable
            ' Dates are sent as yyyy-MM-dd text so that BETWEEN compares them with bill_date, with
            ' both ends inclusive. Appending "" turns a Nothing string into an empty one, which
            ' the query then reads as no filter.
            Return GetTable(BillSql, "@from", fromDate.ToString("yyyy-MM-dd"), "@to", toDate.ToString("yyyy-MM-dd"), "@pt_no", ptNo & "", "@pt_name", ptName & "",
                            "@bill_no", billNo & "", "@bill_type", billType & "", "@dis_mode", disMode & "", "@dis_hosp", disHosp & "", "@status", status & "", "@insurer", insurer & "")
        End Function

        Public Function GetBillDetailsInd(ByVal fromDate As Date, ByVal toDate As Date, ByVal ptNo As String, ByVal ptName As String, ByVal billNo As String, ByVal status As String, ByVal billType As String, ByVal insurer As String) As DataTable
            ' Passes an empty disMode and disHosp, so those two filters are off. The status and
            ' billType parameters arrive in the opposite order to GetBillDetailsIndmode and are
            ' swapped here.
            Return GetBillDetailsIndmode(fromDate, toDate, ptNo, ptName, billNo, billType, "", "", status, insurer)
        End Function
    End Class

End Namespace
