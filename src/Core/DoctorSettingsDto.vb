Namespace Cylaza.Mediware.CAS.Core
    ''' <summary>
    ''' A doctor's settings: the label shown before the doctor's name, "" where none is set.
    ''' </summary>
    Public Class DoctorSettingsDto
        Public Property DefaultDocLabel As String = ""
    End Class
End Namespace
