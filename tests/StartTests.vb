''' <summary>
''' Showing the default Form1 fires its Load handler. With mesdocs on its own temp folder and
''' versite cleared first, the test expects the no-licence caption from controle and versite 0.0.1
''' from the seeded message.
''' </summary>
Public Class StartTests
    <Fact>
    Sub LoadRunsTheLicenceCheckThenTheVersionCheck()
        mesdocs = IO.Directory.CreateDirectory(IO.Path.Combine(IO.Path.GetTempPath(), "probase-start")).FullName
        versite = ""
        Sql("DELETE FROM messages")
        Sql("INSERT INTO messages (logiciel, message) VALUES ('PROBASE', @p0)", "version 0.0.1 disponible")
        Dim form = Global.ProBase.My.MyProject.Forms.Form1
        form.Show()
        form.Close()
        Assert.EndsWith(" Licence non activée...", form.Text)
        Assert.Equal("0.0.1", versite)
    End Sub
End Class
