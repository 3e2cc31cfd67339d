' Checks that TrialNotice.Clicks stays at 1 across two Model creations, that the placeholder key
' leaves LicenseKey empty, that LicenseManager grants no licence for Action, and that a model made
' afterwards still accepts shapes.
Imports System.ComponentModel
Imports Aldeno.ERM

Namespace ERM

    Public Class LicenseTests

        <Fact>
        Public Sub TrialNoticeShowsOnceAndTheModelWorks()
            Dim objFirst As Model = TrialNotice.Create(Function() New Model())
            Assert.Equal(1, TrialNotice.Clicks)

            ' The placeholder key the program applies is not applied: no key, no licence, and the
            ' notice does not show again.
            Dim objLicense As New Aldeno.ERM.License
            objLicense.License("YOUR-LICENSE-KEY", LicenseUsageMode.Runtime)
            Assert.Equal("", objLicense.LicenseKey)
            Dim objGranted As System.ComponentModel.License = Nothing
            ' IsValid also runs inside TrialNotice.Create, and objGranted must remain Nothing when
            ' it returns False.
            Assert.False(TrialNotice.Create(Function() LicenseManager.IsValid(GetType(Aldeno.ERM.Action), Nothing, objGranted)))
            Assert.Null(objGranted)
            Dim objSecond As Model = TrialNotice.Create(Function() New Model())
            Assert.Equal(1, TrialNotice.Clicks)
            objSecond.Shapes.Add("shape", New Point(10, 10))
            Assert.Equal(1, objSecond.Shapes.Count)
        End Sub

    End Class

End Namespace
