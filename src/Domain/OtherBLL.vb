Namespace Cylaza.Sysatro.CAS.Domain

    ' Page_Load creates one of each of these and calls nothing on them.
    Public Class DoctorBLL
    End Class

    Public Class AppointmentBLL
    End Class

    Public Class ScheduleBLL
    End Class

    Public Class SpecialityBLL
    End Class

    Public Class SalutationBLL
    End Class

End Namespace
