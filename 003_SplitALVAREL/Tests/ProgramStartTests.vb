''' <summary>
''' Shows a fresh main form and checks its title, tabs, spreadsheet rows and the config file it
''' creates and rewrites on close. It then checks that setting Macro.Running turns Stop on and Run
''' off.
''' </summary>
<TestClass>
Public Class ProgramStartTests

    <TestMethod>
    Public Sub Start_OpensTheMainWindowCreatesTheConfigAndClosingSavesIt()
        Dim configFile = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "ZalroRia", "config.txt")
        Dim userConfig = If(File.Exists(configFile), File.ReadAllText(configFile), Nothing)
        ' The user's config is kept in memory and the file is deleted, so the form has to create
        ' it; it is written back afterwards.
        File.Delete(configFile)
        Try
            Dim form As New Global.SplitALVAREL.FrmSplitALVAREL()
            form.Show()
            Application.DoEvents()
            StringAssert.StartsWith(form.Text, "ZalroRia Macro Interpreter v")
            CollectionAssert.AreEqual({"Information", "Analysis", "Spreadsheet"}, form.TabControl1.TabPages.Cast(Of TabPage).Select(Function(p) p.Text).ToArray())
            Assert.AreEqual(1000, form.DGV1.RowCount)
            StringAssert.EndsWith(File.ReadAllText(configFile), "VizGroups ")
            form.Close()
            ' After Close, the VizGroups entry ends with CrLf, which shows the file was written
            ' again.
            StringAssert.Contains(File.ReadAllText(configFile), "VizGroups " & vbCrLf)
        Finally
            If userConfig IsNot Nothing Then File.WriteAllText(configFile, userConfig)
        End Try
    End Sub

    <TestMethod>
    Public Sub RunAndStopButtons_FollowTheMacroState()
        OpenDataFile(MakeDataFile("buttons", {"a"}, 10, Function(c, s) s))
        FrmSplitALVAREL.TxtMacro.Text = "active a"
        Macro.Running = True
        ' Messages are pumped for up to three seconds until the form reacts to Running.
        Dim until = DateTime.Now.AddSeconds(3)
        While DateTime.Now < until AndAlso Not FrmSplitALVAREL.BtnMacroStop.Enabled
            Application.DoEvents()
        End While
        ' Running is cleared before the asserts so that it is reset even when one fails.
        Macro.Running = False
        Assert.IsTrue(FrmSplitALVAREL.BtnMacroStop.Enabled)
        Assert.IsFalse(FrmSplitALVAREL.BtnMacroRun.Enabled)
    End Sub
End Class
