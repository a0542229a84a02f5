Namespace Cylaza.Sysatro.CAS.Domain

    Public Class HospitalSettingsDto
        Public Property WebImagePath As String
    End Class

    Public Class SettingsBLL

        ' The hospital's settings, read from Web.config's appSettings.
        Public Function GetHospitalSettings() As HospitalSettingsDto
            ' The setting is read on every call, and a missing key leaves WebImagePath Nothing.
            Return New HospitalSettingsDto With {.WebImagePath = ConfigurationManager.AppSettings("WebImagePath")}
        End Function

    End Class

End Namespace
