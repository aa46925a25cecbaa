''' <summary>
''' Checks a user name and registration code against two license key configurations in turn and, on
''' a match, raises events for the user, key, version and product edition the key unlocks. Handlers
''' must be attached before ChabiWala runs, and nothing is raised when neither check passes.
''' </summary>
Friend Class clsChabiWala
#Region "EVENTs"
    ''' <summary>
    ''' Every event passes its value ByRef, so a handler can change the argument it receives.
    ''' </summary>
    Friend Event RegisteredVersion(ByRef Version As Short)
    Friend Event RegisteredUser(ByRef User As String)
    Friend Event RegisteredKey(ByRef Key As String)
    Friend Event RegisteredProductCode(ByRef ProductCode As Main.en_PRODUCT_CODES)
#End Region

#Region "FUNCTIONs"
    Friend Sub ChabiWala(ByVal UserName As String, ByVal RegistrationCode As String)

        Dim kExpiryDate As Date
        Dim kmLicense As New clsLicenseKey
        Dim kiVersion As Short

        ' The full edition is checked first, so a code accepted by both checks is reported only as
        ' the full edition.
        If kmLicense.ValidateKey(RegistrationCode, "1C3C49272B30061D37042204030700735B5D5D5052474535063D070B05160C1D2F131E4F2B2E061300010A5D4A6B524B46", UserName, 8883, kExpiryDate, kiVersion) = True Then
            RaiseEvent RegisteredUser(UserName)
            RaiseEvent RegisteredKey(RegistrationCode)
            RaiseEvent RegisteredVersion(kiVersion)
            ' The product code is raised last, after the user, key and version events.
            RaiseEvent RegisteredProductCode(Main.en_PRODUCT_CODES.PRODUCT_CODE_VSNETCODEPRINT_2005)

        ElseIf kmLicense.ValidateKey(RegistrationCode, "1C3C40CECE9D1836B0DE357332C9F180319DD01F7EDE300878FC9C9EA4D94077F0A27BA32DDC225B4A2F40C002C7CE7A3D27AB23FB715980F072BC", UserName, 8885, kExpiryDate, kiVersion) = True Then
            RaiseEvent RegisteredUser(UserName)
            RaiseEvent RegisteredKey(RegistrationCode)
            RaiseEvent RegisteredVersion(kiVersion)
            RaiseEvent RegisteredProductCode(Main.en_PRODUCT_CODES.PRODUCT_CODE_VSNETCODEPRINT_2005_UPGRADE)

        End If
        kmLicense = Nothing
    End Sub
#End Region

End Class
