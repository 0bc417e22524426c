' Each program starts.
Public Class StartTests
    <Fact>
    Public Sub ImportToolWithoutArgumentsPrintsItsMessages()
        ' Runs the built tool under mono with no arguments. It prints the missing-arguments
        ' message and then the abort message.
        Dim out As String = RunExe(ImportTool())
        Assert.Contains("Fehlende Anzahl Argumente (Typ, Anzahl, Inputfilename)", out)
        Assert.Contains("Fehlerhaft abgebrochen.", out)
    End Sub

    <Fact>
    Public Sub LicenceManagerShowsSplashAndStartForm()
        ' Both forms are shown in-process, and DoEvents lets them appear before the checks. Using
        ' disposes them afterwards.
        Using splash As New Loader.main_loader(), start As New Loader.frm_startup()
            splash.Show()
            start.Show()
            Application.DoEvents()
            Assert.True(splash.Visible)
            Assert.True(start.Controls.OfType(Of Button)().Any(Function(b) b.Text = "Starten"))
        End Using
    End Sub
End Class
