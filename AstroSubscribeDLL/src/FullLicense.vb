Imports System.IO
Imports AstroUtil.RijndaelSimple


''' <summary>
''' Full license tied to the device: the license file must hold exactly the activation key derived
''' from the device ID with product code F.
''' </summary>
Public Class FullLicense
    Inherits AstroLicense

    Private ReadOnly Property LicPath As String
        Get
            Return AstroUI.FullLicPath
        End Get
    End Property

    Public Overrides Function IsValid() As Boolean
        Try

            ' Any read failure, such as a missing license file, is caught and yields False.
            Dim currentKey As String = File.ReadAllText(LicPath)
            Dim sk As String = AstroLicense.DeviceID
            Dim serialKey As String = GenerateSerialKey(AstroLicense.DeviceID, "F")
            Dim activationKey As String = GenerateActivationKey(serialKey, "F")
            Return currentKey = activationKey
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function Activate(ActivationKey As String) As Boolean
        Try
            Dim s As String = GenerateSerialKey(AstroLicense.DeviceID, "F")
            Dim aK As String = GenerateActivationKey(s, "F")
            ' Only a key equal to the derived one is written to the file; otherwise nothing is
            ' written and False is returned.
            If ActivationKey = aK Then
                File.WriteAllText(LicPath, ActivationKey)
                Return True
            End If
        Catch ex As Exception
        End Try
        Return False
    End Function
End Class
