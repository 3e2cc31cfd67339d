Imports System.ComponentModel
Imports Aldeno.ERM

Namespace ERM

    Public Class LicenseTests

        <Fact>
        Public Sub PlaceholderKeyLeavesTheComponentInItsTrial()
            Dim objLicense As New Aldeno.ERM.License
            objLicense.License("YOUR-LICENSE-KEY", LicenseUsageMode.Runtime)
            Assert.Equal("", objLicense.LicenseKey)
            Assert.True(IsDate(objLicense.ReleaseDate()))

            Dim objGranted As System.ComponentModel.License = Nothing
            Dim blnValid As Boolean = TrialNotice.Create(Function() LicenseManager.IsValid(GetType(Aldeno.ERM.Action), Nothing, objGranted))
            Assert.False(blnValid)
            Assert.Null(objGranted)
        End Sub

        <Fact>
        Public Sub TrialNoticeShowsOnceAndTheModelWorks()
            Dim objFirst As Model = TrialNotice.Create(Function() New Model())
            Assert.Equal(1, TrialNotice.Clicks)

            Dim objSecond As Model = TrialNotice.Create(Function() New Model())
            Assert.Equal(1, TrialNotice.Clicks)
            objSecond.Shapes.Add("shape", New Point(10, 10))
            Assert.Equal(1, objSecond.Shapes.Count)
        End Sub

    End Class

End Namespace
