''' <summary>
''' Drives controle through its licence outcomes using shared globals and the single default Form1.
''' xUnit builds a new instance per test, so the constructor points mesdocs at a temp folder,
''' deletes any licence file and resets licence, the three flags and the caption, keeping one test's
''' state out of the next. With no file, nofile is set, licence becomes "False" and the caption
''' warns; an empty file gives "False" and leaves the caption blank. An unknown key clears verifkey.
''' A ProBase row with statut '1' holding this machine's processor id yields the "désactivée"
''' caption and is deleted in Finally.
''' </summary>
Public Class LicenceTests
    Private ReadOnly form As Form1 = Global.ProBase.My.MyProject.Forms.Form1

    Public Sub New()
        mesdocs = IO.Directory.CreateDirectory(IO.Path.Combine(IO.Path.GetTempPath(), "probase-licence")).FullName
        IO.File.Delete(IO.Path.Combine(mesdocs, "licence_probase.txt"))
        licence = Nothing
        verifkey = False
        nofile = False
        cpudiff = False
        form.Text = ""
    End Sub

    Private Sub WriteKey(key As String)
        IO.File.WriteAllText(IO.Path.Combine(mesdocs, "licence_probase.txt"), key)
    End Sub

    <Fact>
    Sub ThisPcHasAnId()
        Assert.NotEqual("", ProBase.nsProcessorID.CPUId.GetProcessorId())
    End Sub

    <Fact>
    Sub NoLicenceFileIsNotActivated()
        controle()
        Assert.True(nofile)
        Assert.Equal("False", licence)
        Assert.EndsWith(" Licence non activée...", form.Text)
    End Sub

    <Fact>
    Sub AnEmptyFileIsRefused()
        WriteKey("")
        controle()
        Assert.Equal("False", licence)
        Assert.False(nofile)
        Assert.Equal("", form.Text)
    End Sub

    <Fact>
    Sub AKeyTheServerDoesNotHoldIsRefused()
        WriteKey("PB-UNKNOWN")
        verifkey = True
        controle()
        Assert.False(verifkey)
        Assert.Equal("False", licence)
    End Sub

    <Fact>
    Sub ADeactivatedKeyIsRefused()
        Sql("INSERT INTO ProBase (statut, maintenance, item, auth, cpu) VALUES ('1', CURDATE(), 'ProBase', @p0, @p1)",
            "PB-DEACTIVATED", ProBase.nsProcessorID.CPUId.GetProcessorId())
        Try
            WriteKey("PB-DEACTIVATED")
            controle()
            Assert.True(verifkey)
            Assert.Equal("False", licence)
            Assert.False(cpudiff)
            Assert.EndsWith(" Licence désactivée", form.Text)
        Finally
            Sql("DELETE FROM ProBase WHERE auth = @p0", "PB-DEACTIVATED")
        End Try
    End Sub
End Class
