Public Class CIniTests

    ''' Settings written into a database table through CIni come back, typed, in a new CIni on the
    ''' same file; a key never written gives the caller's default.
    <Fact>
    Public Sub DatabaseSettingsWrittenAndReadBack()
        Dim sPath As String = IO.Path.Combine(NewTempDir(), "Profile.mdb")
        Dim oIni As New CIni(sPath, "Ini")
        oIni.SaveData("Chart", "Bars", 250)
        oIni.SaveData("Chart", "Title", "O'Neil ""daily""")
        oIni.SaveData("Chart", "Log", True)
        oIni.SaveData("Chart", "Scale", 1.25R)
        oIni.SaveData("Chart", "Start", #3/4/2021 10:30:00 AM#)
        oIni.SaveData("Chart", "Blob", New Byte() {1, 2, 255})
        oIni.SaveData("Chart", "Bars", 300)
        oIni.Dispose()

        Dim oAgain As New CIni(sPath, "Ini")
        Assert.Equal(300, oAgain.LoadData("chart", "BARS", 0))
        Assert.Equal("O'Neil ""daily""", oAgain.LoadData("Chart", "Title", ""))
        Assert.True(oAgain.LoadData("Chart", "Log", False))
        Assert.Equal(1.25R, oAgain.LoadData("Chart", "Scale", 0R))
        Assert.Equal(#3/4/2021 10:30:00 AM#, oAgain.LoadData("Chart", "Start", Date.MinValue))
        Assert.Equal(New Byte() {1, 2, 255}, oAgain.LoadData("Chart", "Blob", New Byte() {}))
        Assert.Equal(CIni.INI_VERSION, oAgain.LoadData("Default", "Version", ""))
        Assert.Equal(42, oAgain.LoadData("Chart", "Missing", 42))
        Assert.Equal("none", oAgain.LoadData("NoSection", "Title", "none"))

        oAgain.DeleteSection("CHART")
        oAgain.Reload()
        Assert.Equal(7, oAgain.LoadData("Chart", "Bars", 7))
        oAgain.Dispose()
    End Sub

    ''' A section copied from another profile database arrives whole under its new name; the
    ''' destination's earlier rows of that name are replaced.
    <Fact>
    Public Sub SectionCopiedFromAnotherDatabase()
        Dim sDir As String = NewTempDir()
        Dim oSource As New CIni(IO.Path.Combine(sDir, "Source.mdb"), "INI")
        oSource.SaveData("Strategy", "Length", 14)
        oSource.SaveData("Strategy", "Name", "RSI")
        oSource.SaveData("Other", "Length", 99)
        oSource.Dispose()

        Dim oDest As New CIni(IO.Path.Combine(sDir, "Dest.mdb"), "INI")
        oDest.SaveData("Copy", "Stale", True)
        oDest.CopySection(IO.Path.Combine(sDir, "Source.mdb"), "Strategy", "Copy")
        Assert.Equal(14, oDest.LoadData("Copy", "Length", 0))
        Assert.Equal("RSI", oDest.LoadData("Copy", "Name", ""))
        Assert.False(oDest.IsExistData("Copy", "Stale"))
        Assert.False(oDest.IsExistSection("Other"))
        oDest.Dispose()

        ' Copying a section the source lacks copies no rows, and is told as a failure.
        Dim oDB As DAO.Database = VCheck.modGlobals.goDBEngine.OpenDatabase(IO.Path.Combine(sDir, "Dest.mdb"))
        Assert.True(oDest.CopyTableDataFromExternalDB(oDB, "INI", IO.Path.Combine(sDir, "Source.mdb"), "Strategy"))
        Assert.False(oDest.CopyTableDataFromExternalDB(oDB, "INI", IO.Path.Combine(sDir, "Source.mdb"), "Missing"))
        oDB.Close()
    End Sub

    ''' A store on the caller's open database (as the voting blocks hand in their protected
    ''' strategy file) stays on that database through Reload and a section copied from another file,
    ''' and leaves it open for its owner.
    <Fact>
    Public Sub CallersDatabaseKeptThroughReloadAndCopy()
        Dim sDir As String = NewTempDir()
        Dim oSource As New CIni(IO.Path.Combine(sDir, "Source.mdb"), "INI")
        oSource.SaveData("Strategy", "Length", 14)
        oSource.Dispose()
        Dim sPath As String = IO.Path.Combine(sDir, "Strategy.mdb")
        Dim oIni As New CIni(sPath, "Block", "secret")
        oIni.SaveData("Block", "Bars", 250)
        oIni.Dispose()

        Dim oDB As DAO.Database = VCheck.modGlobals.goDBEngine.OpenDatabase(sPath, False, False, ";pwd=secret")
        oIni = New CIni(sPath, "Block", "secret", oDB)
        oIni.Reload()
        oIni.CopySection(IO.Path.Combine(sDir, "Source.mdb"), "Strategy", "Copy")
        Assert.Equal(14, oIni.LoadData("Copy", "Length", 0))

        ' A store on the caller's database ignores SwitchToMemory, so this save reaches that
        ' database, which is still open after the store is disposed.
        oIni.SwitchToMemory()
        oIni.SaveData("Block", "Bars", 300)
        oIni.Dispose()
        Dim oAgain As New CIni(sPath, "Block", "secret", oDB)
        Assert.Equal(300, oAgain.LoadData("Block", "Bars", 0))
        oDB.Close()
    End Sub

    ''' Finding sections by the start of their names answers True when any matched, whatever
    ''' section comes last.
    <Fact>
    Public Sub SectionsStartingWithSearchFound()
        Dim oIni As New CIni()
        oIni.SaveData("Order 1", "Qty", 10)
        oIni.SaveData("Stops", "Qty", 30)
        Assert.True(oIni.GetItemListSectionStartWith("order", New SortedList()))
    End Sub

    ''' The shared .ini file calls read and write like kernel32's profile functions.
    <Fact>
    Public Sub IniFileSettingsWrittenAndReadBack()
        Dim sPath As String = IO.Path.Combine(NewTempDir(), "VelmeVik.ini")
        IO.File.WriteAllText(sPath, "; comment" & vbCrLf & "[Paths]" & vbCrLf & "Data = ""C:\Data"" " & vbCrLf & vbCrLf & "[Other]" & vbCrLf & "A=1" & vbCrLf)

        CIni.SaveStringToIni(sPath, "paths", "Logs", "C:\Logs")
        CIni.SaveStringBooleanToIni(sPath, "New", "Enabled", True)
        CIni.SaveStringToIni(sPath, "Other", "A", "2")

        Assert.Equal("C:\Data", CIni.LoadStringFromIni(sPath, "PATHS", "data", "x"))
        Assert.Equal("C:\Logs", CIni.LoadStringFromIni(sPath, "Paths", "Logs", "x"))
        Assert.Equal("2", CIni.LoadStringFromIni(sPath, "Other", "A", "x"))
        Assert.True(CIni.LoadStringBooleanFromIni(sPath, "New", "Enabled", False))
        Assert.Equal("fallback", CIni.LoadStringFromIni(sPath, "Paths", "Missing", "fallback"))
        Assert.Equal("fallback", CIni.LoadStringFromIni(IO.Path.Combine(NewTempDir(), "none.ini"), "Paths", "Data", "fallback"))

        Dim oSection As SortedList = CIni.LoadSectionFromIni(sPath, "Paths", "")
        Assert.Equal(New String() {"Data", "Logs"}, oSection.Keys.Cast(Of String).ToArray())
        ' A section the file lacks has no keys.
        Assert.Empty(CIni.LoadSectionFromIni(sPath, "Missing", ""))

        ' A long value needs the buffer to grow past its first 50 characters.
        Dim sLong As String = New String("z"c, 120)
        CIni.SaveStringToIni(sPath, "Other", "Long", sLong)
        Assert.Equal(sLong, CIni.LoadStringFromIni(sPath, "Other", "Long", ""))

        CIni.SaveSectionToIni("Other", "B=3" & Chr(0) & Chr(0), sPath)
        Assert.Equal("x", CIni.LoadStringFromIni(sPath, "Other", "A", "x"))
        Assert.Equal("3", CIni.LoadStringFromIni(sPath, "Other", "B", "x"))
        Assert.StartsWith("; comment", IO.File.ReadAllText(sPath))
    End Sub

End Class
