' A plain stand-in for the licence-key library ("wrapper to license key dll") that the add-in's
' registration check calls (clsChabiWala.vb, Connect.vb). The real library can't be had, so this
' one accepts no key at all: ValidateKey always returns False and leaves its ByRef results alone.

''' <summary>Checks registration codes. This stand-in refuses every code.</summary>
Public Class clsLicenseKey

    ''' <summary>Always False: no code, key, user or product id passes.</summary>
    Public Function ValidateKey(ByVal RegistrationCode As String, ByVal KeyHex As String, ByVal UserName As String, ByVal ProductId As Integer, ByRef ExpiryDate As Date, ByRef Version As Short) As Boolean
        Return False
    End Function

End Class
