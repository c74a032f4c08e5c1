' Runs the built program as its own process in a scratch folder that holds entries with the
' Windows path names fixed in src/Module1.vb, then reads the folder and what the program printed.
Public Class Module1Tests
    Implements IDisposable

    Private Const SettingsFile As String = "C:\Program Files\Agilent\Optical Dispersion Analyzer\LastState.oda"
    Private Const StartFolder As String = "C:\Documents and Settings"
    Private Const GroupName As String = "Agilent Network Analyzer"
    Private Const ShortcutName As String = "Network Analyzer.lnk"

    Private ReadOnly Scratch As String = Directory.CreateTempSubdirectory().FullName

    Private Function Entry(ParamArray parts As String()) As String
        Return Path.Combine(Scratch, StartFolder, Path.Combine(parts))
    End Function

    Private Sub Touch(ParamArray parts As String())
        Directory.CreateDirectory(Path.GetDirectoryName(Entry(parts)))
        File.WriteAllText(Entry(parts), "x")
    End Sub

    ' The settings file (read-only), two program groups under two profiles (one with a nested
    ' subfolder), two shortcuts, and a sibling folder and another .lnk that must stay.
    Private Sub LayOut()
        File.WriteAllText(Path.Combine(Scratch, SettingsFile), "state")
        File.SetAttributes(Path.Combine(Scratch, SettingsFile), FileAttributes.ReadOnly)
        Directory.CreateDirectory(Entry("bob", GroupName))
        Directory.CreateDirectory(Entry("bob", "Other Group"))
        Touch("alice", "Start Menu", GroupName, "Nested", "readme.txt")
        Touch("alice", "Start Menu", GroupName, "app.lnk")
        Touch("alice", "Desktop", ShortcutName)
        Touch("bob", "Desktop", ShortcutName)
        Touch("bob", "Desktop", "Other.lnk")
    End Sub

    Private Function RunProgram() As String()
        Dim info As New ProcessStartInfo("dotnet", Path.Combine(AppContext.BaseDirectory, "ODACustomActions.dll"))
        info.WorkingDirectory = Scratch
        info.RedirectStandardOutput = True
        Using program As Process = Process.Start(info)
            Dim output As String = program.StandardOutput.ReadToEnd()
            program.WaitForExit()
            Assert.Equal(0, program.ExitCode)
            Return output.Split(ControlChars.NewLine.ToCharArray(), StringSplitOptions.RemoveEmptyEntries)
        End Using
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(Scratch, True)
    End Sub

    <Fact>
    Public Sub DeletesReadOnlySettingsFile()
        LayOut()
        RunProgram()
        Assert.False(File.Exists(Path.Combine(Scratch, SettingsFile)))
    End Sub

    <Fact>
    Public Sub DeletesProgramGroupFoldersWithTheirContents()
        LayOut()
        Dim lines As String() = RunProgram()
        For Each folder As String In {Entry("alice", "Start Menu", GroupName), Entry("bob", GroupName)}
            Assert.False(Directory.Exists(folder))
            Assert.Contains("Deleting Folder:" + Path.GetRelativePath(Scratch, folder), lines)
        Next
        Assert.True(Directory.Exists(Entry("bob", "Other Group")))
    End Sub

    <Fact>
    Public Sub DeletesShortcutsInProfileSubfolders()
        LayOut()
        ' A shortcut in a program group of the profile listed first: its folder is deleted before
        ' the shortcuts, and the other profile's shortcut, found after it, must still be deleted.
        Touch(Path.GetFileName(Directory.GetDirectories(Entry())(0)), GroupName, ShortcutName)
        Dim lines As String() = RunProgram()
        For Each shortcut As String In {Entry("alice", "Desktop", ShortcutName), Entry("bob", "Desktop", ShortcutName)}
            Assert.False(File.Exists(shortcut))
            Assert.Contains("Item:" + Path.GetRelativePath(Scratch, shortcut), lines)
        Next
        Assert.True(File.Exists(Entry("bob", "Desktop", "Other.lnk")))
    End Sub

    <Fact>
    Public Sub PrintsNothingWhenNothingIsThere()
        Assert.Empty(RunProgram())
    End Sub

End Class
