' Stands in for the outside licence service. It ALWAYS refuses: no key, setting, file, environment
' variable or date passes it, and its answer never equals strValidLicense.
Namespace FENROTOR_World
Public Module LicenceTexts
  ''' <summary>The answer a real licence service gives for a valid licence; this stand-in never gives it.</summary>
  Public Const strValidLicense As String = "LICENCE-VALID"
End Module

Public Class LNum
  ''' <summary>Always refuses; the ByRef arguments are left as they are.</summary>
  Public Shared Function CheckLicenseOrTrial(ByRef bEmpty As Boolean, ByRef iEmpty As Integer, ByVal flag As Boolean) As String
    Return "LICENCE-REFUSED: the licence service is not available here"
  End Function
End Class
End Namespace
