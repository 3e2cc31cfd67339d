Imports System.ComponentModel

''' <summary>
''' The component's licence, returned by LicenseProvider when a key is present. No key
''' verification ships with this source, so no key is ever applied: LicenseKey stays empty and
''' the component runs in its trial.
''' </summary>
Public Class License
    Inherits System.ComponentModel.License

#Region " Declarations "

    Private mstrLicenseKey As String = ""
    Private mintLicenseMode As LicenseUsageMode = LicenseUsageMode.Runtime
    Private mblnExpired As Boolean
    Private mblnUnlicensedRuntime As Boolean

#End Region

#Region " Constructors "

    Public Sub New()
        MyBase.New()
    End Sub

#End Region

#Region " Properties "

    <Description("Returns the licence key applied, or an empty string when none is.")> _
    Public Overrides ReadOnly Property LicenseKey() As String
        Get
            Return mstrLicenseKey
        End Get
    End Property

    <Description("Returns the usage mode the licence key was issued for.")> _
    Public ReadOnly Property LicenseMode() As LicenseUsageMode
        Get
            Return mintLicenseMode
        End Get
    End Property

#End Region

#Region " Methods "

    ''' <summary>
    ''' The build date of this assembly, read from its file, in the current culture's short
    ''' date format.
    ''' </summary>
    <Description("Returns the release date of the component as text.")> _
    Public Function ReleaseDate() As String
        Return File.GetLastWriteTime(GetType(License).Assembly.Location).ToShortDateString()
    End Function

    <Description("Records that the trial of this licence has expired.")> _
    Public Sub UnlicensedExpired()
        mblnExpired = True
    End Sub

    <Description("Records that a runtime licence is used at design time.")> _
    Public Sub UnlicensedRuntime()
        mblnUnlicensedRuntime = True
    End Sub

    ''' <summary>
    ''' A key is applied only when the component can verify it, and no verification ships with
    ''' this source: the key is not applied, LicenseKey stays empty and nothing is thrown.
    ''' </summary>
    <Description("Applies a licence key for the usage mode given.")> _
    Public Sub License(ByVal Key As String, ByVal Mode As LicenseUsageMode)
    End Sub

    Public Overrides Sub Dispose()
    End Sub

#End Region

End Class
