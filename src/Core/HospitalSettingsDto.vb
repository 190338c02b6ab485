Namespace Cylaza.Mediware.CAS.Core

    ''' <summary>
    ''' Filled by SettingsBLL from the first hospital_settings row.
    ''' </summary>
    Public Class HospitalSettingsDto
        Public Property PatientPrefix As String
        Public Property PatientNumberLength As Integer
    End Class

End Namespace
