Imports System.Drawing
Imports System.Windows.Forms
Imports System.Text.RegularExpressions
Imports Microsoft.VisualBasic.PowerPacks.Printing
Imports PBP2022

''' <summary>
''' Options, the backups that Paths and Exit keep, the help file and PrintForm.
''' </summary>
Public Class PreferencesTests

    ''' <summary>
    ''' Runs an external program from the given working directory and waits for it to end. Only the
    ''' exit code is returned; the program's output is not captured. UseShellExecute False starts
    ''' the file as an executable rather than opening it through the shell.
    ''' </summary>
    Private Shared Function Run(file As String, args As String, dir As String) As Integer
        Using p As Process = Process.Start(New ProcessStartInfo(file, args) With {.UseShellExecute = False, .WorkingDirectory = dir})
            p.WaitForExit()
            Return p.ExitCode
        End Using
    End Function

    Private Shared Function NewFolder() As String
        ' A GUID in "N" format (32 hex digits, no hyphens) makes each folder unique. The folders
        ' are never deleted.
        Dim folder As String = Path.Combine(Path.GetTempPath(), "pbptest_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Return folder
    End Function

    <Fact>
    Public Sub OptionsOkSavesTheSettingsAndSpeechFindsItsVoice()
        Dim locForm As New frmOptions()
        ' The form is shown first so its load code runs before the check boxes are set and OK is
        ' clicked.
        locForm.Show()
        locForm.chkSAPI.Checked = True
        locForm.chkSBColor.Checked = False
        locForm.chkNoSplash.Checked = True
        locForm.btnOK.PerformClick()
        Assert.NotNull(PublicDeclares.Voice)
        ' Reload rereads the stored settings, so the asserts check what OK saved rather than
        ' values held in memory.
        Global.PBP2022.My.Settings.Reload()
        Assert.True(Global.PBP2022.My.Settings.SAPI)
        Assert.True(Global.PBP2022.My.Settings.NoSplash)
        Assert.False(Global.PBP2022.My.Settings.SBColor)
    End Sub

    <Fact>
    Public Sub OnlyTheFiveNewestBackupsAreKept()
        Dim folder As String = NewFolder()
        Global.PBP2022.My.Settings.BackupPath = folder
        ' The write times run one to seven days ahead, so PBP2022_7 is the newest and PBP2022_1
        ' the oldest.
        For i As Integer = 1 To 7
            File.WriteAllText(Path.Combine(folder, "PBP2022_" & i & ".ZIP"), "")
            File.SetLastWriteTime(Path.Combine(folder, "PBP2022_" & i & ".ZIP"), Now.AddDays(i))
        Next
        ' other.ZIP has the oldest write time of all (now), so it survives only because its name
        ' lies outside the backup name pattern.
        File.WriteAllText(Path.Combine(folder, "other.ZIP"), "")
        frmPBPManagement.DeleteOverFiveBackups()
        ' The expected result is that _1 and _2 are deleted. Sorting is ordinal, so upper-case "P"
        ' sorts before lower-case "o" and other.ZIP comes last.
        Assert.Equal({"PBP2022_3.ZIP", "PBP2022_4.ZIP", "PBP2022_5.ZIP", "PBP2022_6.ZIP", "PBP2022_7.ZIP", "other.ZIP"},
                     Directory.GetFiles(folder).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f, StringComparer.Ordinal).ToArray())
    End Sub

    ''' <summary>Every topic the code opens is a page of the help file the build compiles.</summary>
    <Fact>
    Public Sub EveryHelpTopicTheCodeOpensIsInTheHelpFile()
        Dim work As String = NewFolder()
        Dim help As String = Path.Combine(TestData.SourceFolder(), "Help")
        For Each f As String In Directory.GetFiles(help, "*", SearchOption.AllDirectories)
            ' Cutting the help folder's length plus one separator leaves the relative path, which
            ' is rebuilt under the work folder. The compile therefore writes nothing into the
            ' source tree.
            Dim target As String = Path.Combine(work, f.Substring(help.Length + 1))
            Directory.CreateDirectory(Path.GetDirectoryName(target))
            File.Copy(f, target)
        Next
        Assert.Equal(0, Run("chmcmd", "--no-html-scan PBPHELP2022.hhp", work))
        ' The compiled file is decoded only to search it for topic paths as text.
        Dim chm As String = System.Text.Encoding.UTF8.GetString(File.ReadAllBytes(Path.Combine(work, "PBPHELP2022.CHM")))
        Dim topics As New List(Of String)
        For Each f As String In Directory.GetFiles(TestData.SourceFolder(), "*.vb")
            ' Only calls whose second argument is a string literal beginning "Documents/" are
            ' collected; topics built at run time are not.
            For Each m As Match In Regex.Matches(File.ReadAllText(f), "GetGeneralHelpNew\([^,]+,\s*""(Documents/[^""]+)""")
                topics.Add(m.Groups(1).Value)
            Next
        Next
        ' This guards against the regex matching nothing, which would let the loop below pass with
        ' no checks.
        Assert.Contains("Documents/glossary.htm", topics)
        For Each topic As String In topics
            ' Each topic must appear with a leading "/" in the compiled file. The topic itself is
            ' the failure message.
            Assert.True(chm.Contains("/" & topic), topic)
        Next
    End Sub

    ''' <summary>The printed page (rendered back to an image) shows a child control, which Mono's Form.DrawToBitmap leaves out.</summary>
    <Fact>
    Public Sub PrintFormPrintsTheFormWithItsChildControls()
        Dim folder As String = NewFolder()
        Dim locForm As New Form With {.BackColor = Color.White, .ClientSize = New Size(400, 300)}
        ' The black panel fills the top-left quarter of the 400 by 300 white client area.
        locForm.Controls.Add(New Panel With {.BackColor = Color.Black, .Bounds = New Rectangle(0, 0, 200, 150)})
        locForm.Show()
        Dim printer As New PrintForm(New System.ComponentModel.Container) With {.PrintAction = Drawing.Printing.PrintAction.PrintToFile, .PrintFileName = Path.Combine(folder, "page.ps")}
        printer.Print(locForm, PrintForm.PrintOption.ClientAreaOnly)
        locForm.Close()
        ' Ghostscript renders at 72 dpi, so one image pixel is one PostScript point.
        Assert.Equal(0, Run("gs", "-q -dNOPAUSE -dBATCH -sDEVICE=png16m -r72 -sOutputFile=page.png page.ps", folder))
        Using page As New Bitmap(Path.Combine(folder, "page.png"))
            ' One point is expected to fall on the panel's black and one, further right at the
            ' same height, on the form's white.
            Assert.Equal(Color.Black.ToArgb(), page.GetPixel(140, 120).ToArgb())
            Assert.Equal(Color.White.ToArgb(), page.GetPixel(300, 120).ToArgb())
        End Using
    End Sub

End Class
