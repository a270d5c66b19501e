Imports System.IO
Imports System.Windows.Forms
Imports Microsoft.Win32
Imports QUAVELIA
Imports Program = QUAVELIA.My
Imports Xunit

' Each job of QUAVELIA through the form that My.MyApplication starts. Run with HOME set to a
' temporary folder (see README): My Documents and the saved settings then live there.
Public Class FormTests
    Implements IDisposable

    ''' <summary>
    ''' The exact text the tests expect the form to insert in front of the first archive on each
    ''' SArchiveList line, including the comma and space; Job6 uses it to show that a bare archive
    ''' name elsewhere is left alone.
    ''' </summary>
    Private Const Entry As String = "Fallout - AII-FNV!.bsa, "
    ''' <summary>
    ''' Job2 writes the install folder here; the shared constructor first points MONO_REGISTRY_PATH
    ''' at a fresh temporary folder, so this machine-wide key goes there.
    ''' </summary>
    Private Const GameKey As String = "HKEY_LOCAL_MACHINE\SOFTWARE\Bethesda Softworks\FalloutNV"
    ''' <summary>
    ''' Built from the HOME-based My Documents; the trailing backslash lets tests append file names
    ''' directly, and Dispose deletes the whole folder.
    ''' </summary>
    Private Shared ReadOnly UserFolder As String = My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\My Games\FalloutNV\"
    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test gets its own random folder and INI
    ''' files.
    ''' </summary>
    Private ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    ''' <summary>
    ''' Index 0 is always Fallout_Default.ini; MakeFiles, AssertFiles and the tests rely on this
    ''' order.
    ''' </summary>
    Private ReadOnly Paths As String() = {"Fallout_Default.ini", "Fallout.ini", "FalloutPrefs.ini"}.Select(Function(n) Path.Combine(Folder, n)).ToArray()
    Private Form As New frmNVAII

    Shared Sub New()
        ' Dispose deletes UserFolder recursively, so the tests refuse to run unless it resolves
        ' under the temporary folder.
        If Not UserFolder.StartsWith(Path.GetTempPath()) Then Throw New InvalidOperationException("HOME must be a temporary folder")
        Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", Path.Combine(Path.GetTempPath(), Path.GetRandomFileName()))
    End Sub

    ' Writes the three INI files and saves their paths, as an earlier start would have.
    Private Sub MakeFiles(defaultText As String, Optional otherText As String = Nothing)
        Directory.CreateDirectory(Folder)
        For i = 0 To 2
            ' The default file always gets defaultText; the other two get otherText when it is
            ' given. For example, MakeFiles("", "SArchiveList=" & Entry) leaves the default empty
            ' and puts the entry only in the other two.
            File.WriteAllText(Paths(i), If(i > 0 AndAlso otherText IsNot Nothing, otherText, defaultText))
        Next
        ' With saved paths the form skips its search; CleanFiles clears them again.
        Program.Settings.fallout_default = Paths(0)
        Program.Settings.fallout = Paths(1)
        Program.Settings.falloutprefs = Paths(2)
    End Sub

    ' Runs action while a timer closes every message box and file dialog it opens, through its
    ' accept button when pick is set; returns their captions.
    Private Shared Function Answer(action As Action, Optional pick As Boolean = False) As List(Of String)
        Dim captions As New List(Of String)
        ' The timer ticks on the UI thread, so it only runs while action pumps messages, for
        ' example inside a modal message box or dialog.
        Using timer As New Timer With {.Interval = 50}
            AddHandler timer.Tick, Sub()
                                       ' ToList takes a snapshot because closing a dialog changes
                                       ' OpenForms; the main form is skipped so only dialogs are
                                       ' answered.
                                       For Each dialog In Application.OpenForms.Cast(Of Form).Where(Function(f) TypeOf f IsNot frmNVAII).ToList()
                                           captions.Add(dialog.Text)
                                           ' Without pick, or with no accept button, Close
                                           ' dismisses the dialog as if cancelled.
                                           If pick AndAlso dialog.AcceptButton IsNot Nothing Then dialog.AcceptButton.PerformClick() Else dialog.Close()
                                       Next
                                   End Sub
            timer.Start()
            action()
        End Using
        Return captions
    End Function

    Private Sub AssertFiles(expected As String)
        For Each p In Paths
            Assert.Equal(expected, File.ReadAllText(p))
            ' Each file must also be left read-only by the form.
            Assert.True(New FileInfo(p).IsReadOnly)
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Form.Dispose()
        ' Only folders that a test actually created are cleaned, because GetFiles fails on a
        ' missing folder.
        For Each existing In {Folder, UserFolder}.Where(AddressOf Directory.Exists)
            For Each p In Directory.GetFiles(existing)
                ' The form leaves files read-only, so their attributes are reset before the
                ' recursive delete.
                File.SetAttributes(p, FileAttributes.Normal)
            Next
            Directory.Delete(existing, True)
        Next
    End Sub

    <Fact>
    Public Sub Job1_StartShowsPictureIconAndButtons()
        MakeFiles("SArchiveList=A.bsa")
        Form.Show()
        Assert.NotNull(Form.PictureBox1.Image)
        Assert.NotNull(Form.Icon)
        Assert.Equal({"Activate", "Deactivate", "Build Archive Invalidation"}, {Form.btnValidate.Text, Form.btnDeactivate.Text, Form.btnBuildArchiveInvalidation.Text})
    End Sub

    <Fact>
    Public Sub Job2_FindsDefaultThroughRegistryAndOthersInMyDocuments()
        MakeFiles("SArchiveList=A.bsa")
        Directory.CreateDirectory(UserFolder)
        File.WriteAllText(UserFolder & "Fallout.ini", "")
        File.WriteAllText(UserFolder & "FalloutPrefs.ini", "")
        ' The default file is expected in the installed folder, the other two in UserFolder.
        Registry.SetValue(GameKey, "Installed Path", Folder)
        ' Clearing the saved paths forces the form to search on Show.
        Form.CleanFiles()
        Form.Show()
        Assert.Equal({Folder & "\Fallout_Default.ini", UserFolder & "Fallout.ini", UserFolder & "FalloutPrefs.ini"},
                     {Program.Settings.fallout_default, Program.Settings.fallout, Program.Settings.falloutprefs})
        Assert.True(New FileInfo(UserFolder & "Fallout.ini").IsReadOnly)
    End Sub

    ' A cancelled dialog saves no path, and the window still opens.
    <Theory>
    <InlineData(True)>
    <InlineData(False)>
    Public Sub Job2_AsksForEachFileWhenNoneIsFound(pick As Boolean)
        MakeFiles("SArchiveList=A.bsa")
        ' False avoids an error when the key is already absent, so the registry lookup fails.
        Registry.LocalMachine.DeleteSubKeyTree("SOFTWARE\Bethesda Softworks\FalloutNV", False)
        Form.CleanFiles()
        ' Set in advance so that accepting the dialog returns Paths(0).
        Form.ofdSelector.FileName = Paths(0)
        Dim captions = Answer(AddressOf Form.Show, pick)
        ' One error box is expected for each of the three files.
        Assert.Equal(3, captions.Where(Function(c) c = "Something went wrong!").Count())
        Dim picked = If(pick, Paths(0), "")
        ' A cancelled dialog leaves each path as an empty string.
        Assert.Equal({picked, picked, picked}, {Program.Settings.fallout_default, Program.Settings.fallout, Program.Settings.falloutprefs})
        Assert.False(Form.btnDeactivate.Enabled)
    End Sub

    <Fact>
    Public Sub Job3_FixforOldStripsOnlyTheOldEntry()
        MakeFiles("SArchiveList=AII-FNV!.bsa, A.bsa")
        Form.Show()
        ' Show itself removes the old AII-FNV!.bsa entry from every file.
        AssertFiles("SArchiveList=A.bsa")
        ' The file is read-only after Show, so it must be made writable before rewriting.
        File.SetAttributes(Paths(0), FileAttributes.Normal)
        File.WriteAllText(Paths(0), "SArchiveList=" & Entry & "A.bsa")
        Form.FixforOld()
        Assert.Equal("SArchiveList=" & Entry & "A.bsa", File.ReadAllText(Paths(0)))
    End Sub

    <Theory>
    <InlineData("; " & Entry, "", False)>
    <InlineData("", "SArchiveList=" & Entry, True)>
    Public Sub Job4_StateOnStartComesFromFalloutDefaultAlone(defaultText As String, otherText As String, activate As Boolean)
        MakeFiles(defaultText, otherText)
        Form.Show()
        Assert.Equal(activate, Form.btnValidate.Enabled)
        Assert.Equal(Not activate, Form.btnDeactivate.Enabled)
    End Sub

    <Fact>
    Public Sub Job5_ActivatePutsTheEntryAfterEverySArchiveList()
        MakeFiles("SArchiveList=A.bsa" & vbCrLf & "SArchiveList=B.bsa")
        Form.Show()
        Assert.Equal({"Successfully installed"}, Answer(AddressOf Form.btnValidate.PerformClick))
        ' Both SArchiveList lines get the entry, in all three files.
        AssertFiles("SArchiveList=" & Entry & "A.bsa" & vbCrLf & "SArchiveList=" & Entry & "B.bsa")
        Assert.False(Form.btnValidate.Enabled)
        Assert.True(Form.btnDeactivate.Enabled)
    End Sub

    <Fact>
    Public Sub Job6_DeactivateTakesOutOnlyWhatActivateWrites()
        MakeFiles("SArchiveList=" & Entry & "A.bsa" & vbCrLf & "B=Fallout - AII-FNV!.bsa")
        Form.Show()
        Assert.Equal({"Successfully uninstalled"}, Answer(AddressOf Form.btnDeactivate.PerformClick))
        ' Only the entry directly after "SArchiveList=" is removed; the B line keeps its archive
        ' name.
        AssertFiles("SArchiveList=A.bsa" & vbCrLf & "B=Fallout - AII-FNV!.bsa")
        Assert.True(Form.btnValidate.Enabled)
        Assert.False(Form.btnDeactivate.Enabled)
    End Sub

    <Fact>
    Public Sub Job7_BuildArchiveInvalidationSaysItIsDisabled()
        MakeFiles("SArchiveList=A.bsa")
        Form.Show()
        ' The click shows exactly one box, captioned Sorry.
        Assert.Equal({"Sorry"}, Answer(AddressOf Form.btnBuildArchiveInvalidation.PerformClick))
    End Sub

    <Fact>
    Public Sub Job8_CleanFilesForgetsTheSavedPaths()
        MakeFiles("")
        Form.CleanFiles()
        Assert.Equal({"", "", ""}, {Program.Settings.fallout_default, Program.Settings.fallout, Program.Settings.falloutprefs})
    End Sub

    <Fact>
    Public Sub Job9_PropertiesReadAndSaveThePaths()
        MakeFiles("")
        Dim properties As New Program._properties With {.Fallout = "a.ini", .FalloutPrefs = "b.ini"}
        ' Reload reads back the stored settings, so matching values show that the properties saved
        ' them; FalloutDefault returns the path set by MakeFiles.
        Program.Settings.Reload()
        Assert.Equal({"a.ini", "b.ini", Paths(0)}, {Program.Settings.fallout, Program.Settings.falloutprefs, properties.FalloutDefault})
    End Sub
End Class
