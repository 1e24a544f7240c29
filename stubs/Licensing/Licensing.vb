' STAND-IN: the licence library (assembly DeployLX.Licensing.v5), which no package registry serves.
' Only the members the add-on calls. It stands in for a licence check and ALWAYS REFUSES: Validate
' throws NoLicenseException, registration and deactivation fail. No key, serial, flag, setting or
' date makes it accept, and it never hands out a licence.
Imports System.ComponentModel

Namespace DeployLX.Licensing.v5

    Public Enum SerialNumberFlags
        PerformanceMonitoring = 1
    End Enum

    Public Class LicenseValidationRequestInfo
        Public Property DontShowForms As Boolean
        Public Property ShowFinalErrorReport As Boolean
    End Class

    Public Class LicenseEventArgs
        Inherits EventArgs
    End Class

    Public Class NoLicenseException
        Inherits Exception
        Public Sub New(message As String)
            MyBase.New(message)
        End Sub
    End Class

    Public Class TimeMonitor
        Public ReadOnly Property TimeRemaining As TimeSpan = TimeSpan.Zero
    End Class

    ''' <summary>A licence; nothing is licensed, and Validate never hands one out.</summary>
    Public Class SecureLicense
        Implements IDisposable
        Public ReadOnly Property WasUnlockedThisTime As Boolean = False
        Public ReadOnly Property IsActivated As Boolean = False
        Public ReadOnly Property IsTrial As Boolean = False
        Public ReadOnly Property IsUnlocked As Boolean = False
        Public ReadOnly Property Edition As String = String.Empty
        Public ReadOnly Property SerialNumber As String = String.Empty

        Public Function GetFlag(flag As SerialNumberFlags) As Boolean
            Return False
        End Function

        Public Function GetTimeMonitor() As TimeMonitor
            Return New TimeMonitor()
        End Function

        Public Function RegistrationInfo(name As String) As String
            Return String.Empty
        End Function

        ''' <summary>Registration always fails: no new licence is made.</summary>
        Public Function ShowRegistrationForm(x As Object, licensedType As Type, info As LicenseValidationRequestInfo) As SecureLicense
            Return Nothing
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class SecureLicenseManager
        Inherits LicenseProvider

        Public Shared Event DelayedValidationComplete As EventHandler(Of LicenseEventArgs)
        Public Shared Event DelayedValidationFailed As EventHandler(Of LicenseEventArgs)

        ''' <summary>Always refuses.</summary>
        Public Shared Function Validate(instance As Object, licensedType As Type, info As LicenseValidationRequestInfo) As SecureLicense
            Throw New NoLicenseException("No valid licence was found.")
        End Function

        ''' <summary>Always refuses.</summary>
        Public Shared Function Deactivate(license As SecureLicense, x As Object, licensedType As Type, info As LicenseValidationRequestInfo) As Boolean
            Return False
        End Function

        Public Overrides Function GetLicense(context As LicenseContext, type As Type, instance As Object, allowExceptions As Boolean) As License
            If allowExceptions Then Throw New LicenseException(type, instance, "No valid licence was found.")
            Return Nothing
        End Function
    End Class

End Namespace
