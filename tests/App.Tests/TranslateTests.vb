Imports System.Net

Public Class TranslateTests
    <Fact>
    Public Sub LicensedCopyTranslatesThroughTheStandInAndKeepsTextWhenItIsGone()
        Ui.Run(Sub()
                   Dim stub As New TranslateStub(0)
                   stub.Start()
                   ' Routing the default proxy to the stub sends the program's web requests to it;
                   ' the port is read only after Start.
                   WebRequest.DefaultWebProxy = New WebProxy("http://127.0.0.1:" & stub.Port & "/")
                   Dim main As frmMain = Ui.Main()
                   Try
                       ' The button is offered to a licensed copy only, beside a .resources file.
                       main.LoadFile(TestFiles.ResourceFile("translate.resources"))
                       main.ToolbarControl1.Items(7).PerformClick()
                       main.comboBoxAdd.SelectedIndex = 2
                       Assert.False(main.Button1.Visible)
                       LicenseManager.IsLicensed = True
                       ' Moving away from choice 2 and back re-runs the visibility check now that
                       ' the flag is set.
                       main.comboBoxAdd.SelectedIndex = 0
                       main.comboBoxAdd.SelectedIndex = 2
                       Assert.True(main.Button1.Visible)
                       main.ComboBox1.SelectedIndex = main.ComboBox1.FindStringExact("English")
                       main.ComboBox2.SelectedIndex = main.ComboBox2.FindStringExact("German")
                       main.txtData.Text = "Hello world"
                       main.Button1.PerformClick()
                       ' The stub prefixes the target language's code in brackets.
                       Assert.Equal("[de] Hello world", main.txtData.Text)
                       main.ComboBox2.SelectedIndex = main.ComboBox2.FindStringExact("French")
                       main.txtData.Text = "Good morning"
                       main.Button1.PerformClick()
                       Assert.Equal("[fr] Good morning", main.txtData.Text)
                       stub.Stop()
                       ' With the stub stopped, the translation fails, and the text and the button
                       ' must be left as they were.
                       main.Button1.PerformClick()
                       Assert.Equal("Good morning", main.txtData.Text.Replace("[fr] ", "").Replace("[fr]", ""))
                       Assert.Equal("[fr] Good morning", main.txtData.Text)
                       Assert.True(main.Button1.Enabled)
                   Finally
                       ' The licence flag is shared, so it is reset for later tests even when an
                       ' assertion fails.
                       LicenseManager.IsLicensed = False
                       stub.Stop()
                   End Try
               End Sub)
    End Sub
End Class
