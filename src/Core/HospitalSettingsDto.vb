Namespace Cylaza.Mediware.CAS.Core
    ''' <summary>The hospital's settings that the TPR chart reads (one row of HospitalSettings).</summary>
    Public Class HospitalSettingsDto
        ''' <summary>Lab test codes (tsc_pdcodesub) of the MELD score's results.</summary>
        Public Property MeldCreatinine As String = ""
        Public Property MeldBilirubin As String = ""
        Public Property MeldINR As String = ""
        Public Property MeldSodium As String = ""
        ''' <summary>"F" or "C".</summary>
        Public Property DefaultUnitOfTemp As String = ""
    End Class
End Namespace
