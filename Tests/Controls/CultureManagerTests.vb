Imports System.Globalization
Imports Landador.Utils

Public Class CultureManagerTests

    <Fact>
    Public Sub SwitchingTheCultureReappliesTheFormsResources()
        ' The thread's UI culture is saved here and put back in Finally, whatever the asserts do.
        Dim saved As CultureInfo = Threading.Thread.CurrentThread.CurrentUICulture
        Try
            ' Set before the form is built, so its resources are applied in Italian, giving
            ' "Ciao".
            CultureManager.ApplicationUICulture = New CultureInfo("it-IT")
            Using f As New Controls.CultureTestForm
                Dim raised As CultureInfo = Nothing
                ' Keeps the culture that the event passes, checked after the switch to en.
                AddHandler f.CultureManager1.ApplicationUICultureChanged, Sub(c) raised = c
                Assert.Equal("Ciao", f.lblSaluto.Text)

                ' Switching the application culture reapplies the English resources to the live
                ' form and its label.
                CultureManager.ApplicationUICulture = New CultureInfo("en")
                Assert.Equal("Test", f.Text)
                Assert.Equal("Hello", f.lblSaluto.Text)
                ' AccessibleName stays Nothing because the form excludes it from reapplied
                ' properties.
                Assert.Null(f.lblSaluto.AccessibleName)
                Assert.Equal("en", raised.Name)

                CultureManager.ApplicationUICulture = New CultureInfo("it-IT")
                ' Switching back restores the Italian text, so the change works both ways.
                Assert.Equal("Ciao", f.lblSaluto.Text)
            End Using
        Finally
            Threading.Thread.CurrentThread.CurrentUICulture = saved
        End Try
    End Sub

End Class
