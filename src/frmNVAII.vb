''' <summary>
''' Adds or removes one archive name in the SArchiveList entries of the game's three ini files. On
''' load it resolves the file paths into FileLocations from saved settings, the registry, the
''' Documents folder or a file dialog. It then strips an older form of the entry and reads
''' Fallout_Default.ini to decide which of the two buttons is enabled. The activate and deactivate
''' handlers walk that same list, so GetFileLocations must run first. Each file is made writable,
''' read whole, rewritten by a string replacement and set read-only again, using the shared reader,
''' writer and FileInfo fields as scratch state.
''' </summary>
Public Class frmNVAII
    Dim FileControls As System.IO.FileInfo
    Dim FileReader As System.IO.StreamReader
    Dim FileWriter As System.IO.StreamWriter
    ''' <summary>
    ''' Untyped, so it holds the whole file text as an Object between the read and the write of one
    ''' file, and is cleared after each file.
    ''' </summary>
    Dim FileContent

    ''' <summary>
    ''' Path strings, with zero to three entries, filled only by GetFileLocations and read by all
    ''' three rewrite loops.
    ''' </summary>
    Dim FileLocations As New ArrayList

    ''' <summary>
    ''' Paths are added in the order default, Fallout.ini, FalloutPrefs.ini; a file the player
    ''' does not pick in the dialog is left out and asked for again at the next start.
    ''' Found paths are kept in settings, so later runs skip detection.
    ''' </summary>
    Public Sub GetFileLocations()

        ' For example Documents\My Games\FalloutNV\, used for Fallout.ini and FalloutPrefs.ini but
        ' not for Fallout_Default.ini.
        Dim UserFolder As String = My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\My Games\FalloutNV\"

        If My.Settings.fallout_default = "" Then
            ' A missing key or value returns Nothing, which VB's string comparison treats as equal
            ' to "", so both cases lead to the dialog.
            If My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Bethesda Softworks\FalloutNV", "Installed Path", Nothing) = "" Then
                MessageBox.Show("I can't find Fallout_Default.ini, please select it in the following window. The one in the Fallout New Vegas directory.", "Something went wrong!", MessageBoxButtons.OK, MessageBoxIcon.Error)
                If ofdSelector.ShowDialog() = DialogResult.OK Then
                    My.Settings.fallout_default = ofdSelector.FileName
                    FileLocations.Add(My.Settings.fallout_default)
                End If
            Else
                ' The default ini path is the registry install path joined with the file name.
                My.Settings.fallout_default = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Bethesda Softworks\FalloutNV", "Installed Path", Nothing) & "\Fallout_Default.ini"
                FileLocations.Add(My.Settings.fallout_default)
            End If
        Else
            ' A saved path is reused as is.
            FileLocations.Add(My.Settings.fallout_default)
        End If

        If My.Settings.fallout = "" Then
            If (Not System.IO.File.Exists(UserFolder & "Fallout.ini")) Then
                MessageBox.Show("I can't find Fallout.ini, please select it in the following window. The one in the Fallout New Vegas directory.", "Something went wrong!", MessageBoxButtons.OK, MessageBoxIcon.Error)
                If ofdSelector.ShowDialog() = DialogResult.OK Then
                    My.Settings.fallout = ofdSelector.FileName
                    FileLocations.Add(My.Settings.fallout)
                End If
            Else
                My.Settings.fallout = UserFolder & "Fallout.ini"
                FileLocations.Add(My.Settings.fallout)
            End If
        Else
            FileLocations.Add(My.Settings.fallout)
        End If


        If My.Settings.falloutprefs = "" Then
            If (Not System.IO.File.Exists(UserFolder & "FalloutPrefs.ini")) Then
                MessageBox.Show("I can't find FalloutPrefs.ini, please select it in the following window. The one in the Fallout New Vegas directory.", "Something went wrong!", MessageBoxButtons.OK, MessageBoxIcon.Error)
                If ofdSelector.ShowDialog() = DialogResult.OK Then
                    My.Settings.falloutprefs = ofdSelector.FileName
                    FileLocations.Add(My.Settings.falloutprefs)
                End If
            Else
                My.Settings.falloutprefs = UserFolder & "FalloutPrefs.ini"
                FileLocations.Add(My.Settings.falloutprefs)
            End If
        Else
            FileLocations.Add(My.Settings.falloutprefs)
        End If
    End Sub

    ''' <summary>
    ''' Clearing the saved paths makes the next GetFileLocations detect them again. The paths
    ''' already in FileLocations are kept.
    ''' </summary>
    Public Sub CleanFiles()
        My.Settings.fallout = ""
        My.Settings.fallout_default = ""
        My.Settings.falloutprefs = ""
    End Sub

    Public Sub FixforOld()
        ' Removes the older entry only where it directly follows "SArchiveList=". For example,
        ' "SArchiveList=AII-FNV!.bsa, Fallout - Textures.bsa" becomes "SArchiveList=Fallout -
        ' Textures.bsa".
        For i As Integer = 0 To FileLocations.Count - 1
            FileControls = New IO.FileInfo(FileLocations(i).ToString)
            ' The read-only flag is cleared so the writer can open the file, and it is set again
            ' after the write.
            FileControls.IsReadOnly = False
            FileReader = New IO.StreamReader(FileLocations(i).ToString)
            FileContent = FileReader.ReadToEnd.Replace("SArchiveList=AII-FNV!.bsa, ", "SArchiveList=")
            ' The reader is closed before a writer opens the same path, which would otherwise
            ' still be in use.
            FileReader.Close()
            ' This StreamWriter constructor overwrites the file rather than appending to it.
            FileWriter = New IO.StreamWriter(FileLocations(i).ToString)
            FileWriter.Write(FileContent.ToString)
            FileWriter.Close()
            FileContent = Nothing
            FileControls.IsReadOnly = True
        Next
    End Sub

    Private Sub frmNVAII_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        GetFileLocations()
        ' The older entry is removed on every start, before the state check reads the file.
        FixforOld()

        Dim Reader As IO.StreamReader
        Dim isloaded As Boolean = False

        ' Only Fallout_Default.ini is read to decide whether the entry is active. Any line
        ' containing the name counts. When the player picked none, Activate is offered.
        If My.Settings.fallout_default <> "" Then
            Reader = New IO.StreamReader(My.Settings.fallout_default)
            While Not Reader.EndOfStream
                ' ReadLine is called inside the condition, so each pass consumes exactly one line.
                If Reader.ReadLine.Contains("Fallout - AII-FNV!.bsa") Then
                    isloaded = True
                End If
            End While
            Reader.Close()
        End If

        If isloaded = True Then
            btnValidate.Enabled = False
            btnDeactivate.Enabled = True
        Else
            btnValidate.Enabled = True
            btnDeactivate.Enabled = False
        End If
    End Sub

    Private Sub btnValidate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnValidate.Click
        For i As Integer = 0 To FileLocations.Count - 1
            FileControls = New IO.FileInfo(FileLocations(i).ToString)
            FileControls.IsReadOnly = False
            FileReader = New IO.StreamReader(FileLocations(i).ToString)
            ' Every "SArchiveList=" in the file gets the entry put in front. For example,
            ' "SArchiveList=Fallout - Textures.bsa" becomes "SArchiveList=Fallout - AII-FNV!.bsa,
            ' Fallout - Textures.bsa".
            FileContent = FileReader.ReadToEnd.Replace("SArchiveList=", "SArchiveList=Fallout - AII-FNV!.bsa, ")
            FileReader.Close()
            FileWriter = New IO.StreamWriter(FileLocations(i).ToString)
            FileWriter.Write(FileContent.ToString)
            FileWriter.Close()
            FileContent = Nothing
            FileControls.IsReadOnly = True
        Next

        MessageBox.Show("Fallout New Vegas ArchiveInvalidation Invalidated has been activated - Have fun playing your game", "Successfully installed", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

        ' The buttons are swapped to match what the load check would now find.
        btnValidate.Enabled = False
        btnDeactivate.Enabled = True

    End Sub

    Private Sub btnDeactivate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDeactivate.Click
        For i As Integer = 0 To FileLocations.Count - 1
            FileControls = New IO.FileInfo(FileLocations(i).ToString)
            FileControls.IsReadOnly = False
            FileReader = New IO.StreamReader(FileLocations(i).ToString)
            ' Removes the entry with its trailing comma and space anywhere in the file, undoing
            ' the insertion made on activation.
            FileContent = FileReader.ReadToEnd.Replace("Fallout - AII-FNV!.bsa, ", "")
            FileReader.Close()
            FileWriter = New IO.StreamWriter(FileLocations(i).ToString)
            FileWriter.Write(FileContent.ToString)
            FileWriter.Close()
            FileContent = Nothing
            FileControls.IsReadOnly = True
        Next

        MessageBox.Show("Fallout New Vegas ArchiveInvalidation Invalidated has been de-activated - Have fun playing your game", "Successfully uninstalled", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

        ' The buttons are set back to the inactive state.
        btnValidate.Enabled = True
        btnDeactivate.Enabled = False
    End Sub

    Private Sub btnBuildArchiveInvalidation_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBuildArchiveInvalidation.Click
        ' Only shows a message and changes no file.
        MessageBox.Show("This function is currently disabled", "Sorry", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

End Class
