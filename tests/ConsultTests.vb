Imports Xunit

' Drives Form1's Consult button with the HASP stand-in pointed at a keys file of the test's own.
Public Class ConsultTests
    ''' <summary>
    ''' Sets the keys file, clicks Button1 on a shown Form1 and returns the texts of GroupBox1's
    ''' controls; every message box closed meanwhile is added to dialogs.
    ''' </summary>
    Private Shared Function Consult(keysFile As String, dialogs As List(Of Form)) As List(Of String)
        ' The variable is process-wide and FindKeys reads it on each query, so it must be set
        ' before the click.
        Environment.SetEnvironmentVariable("HASP_KEYS", keysFile)
        Using form As New Visor_Licencias.Form1()
            form.Show()
            ' Closes any message box that the click opens, so the run can't hang.
            Using closer As New Timer With {.Interval = 200}
                AddHandler closer.Tick, Sub()
                                            ' ToList snapshots OpenForms first, since closing a
                                            ' form changes that collection during the loop.
                                            For Each open As Form In Application.OpenForms.Cast(Of Form).ToList()
                                                If open IsNot form Then dialogs.Add(open) : open.Close()
                                            Next
                                        End Sub
                closer.Start()
                ' PerformClick runs the handler synchronously; the timer can only tick while a
                ' modal box pumps messages, so closing it lets this call return.
                CType(form.Controls("Button1"), Button).PerformClick()
            End Using
            Return form.Controls("GroupBox1").Controls.Cast(Of Control).Select(Function(c) c.Text).ToList()
        End Using
    End Function

    <Fact>
    Public Sub ListsEachKeyAndItsRecognisedFeaturesWithCountsFromMemory()
        Dim memoryHl = New Byte(47) {}, memorySl = New Byte(47) {}
        memoryHl(2) = 12 : memoryHl(3) = 0 : memoryHl(4) = 0 : memoryHl(22) = 6 : memoryHl(23) = 3
        ' Each chosen SL byte holds its index plus one, e.g. byte 10 holds 11.
        For Each i In {10, 11, 14, 18, 20, 24, 28, 30, 34}
            memorySl(i) = CByte(i + 1)
        Next
        Dim keysFile = IO.Path.GetTempFileName(), dialogs As New List(Of Form)
        ' Key 11's memory is written as spaced hex pairs, key 22's unspaced; Login strips spaces,
        ' so both parse into 48 bytes.
        IO.File.WriteAllText(keysFile,
            "<keys><hasp id=""11"" type=""HASP-HL"" memory=""" & BitConverter.ToString(memoryHl).Replace("-", " ") & """>" &
            "<feature id=""0""/><feature id=""6""/><feature id=""9""/><feature id=""1""/></hasp>" &
            "<hasp id=""22"" type=""HASP-SL"" memory=""" & BitConverter.ToString(memorySl).Replace("-", "") & """>" &
            "<feature id=""10""/><feature id=""17""/><feature id=""3""/></hasp></keys>")

        Assert.Equal({
            "KEY: 11( USB KEY )",
            "VPAR  ( CORES: 1  , MAX PLATES: 12 )",
            "CIDAR ( CORES: 6  , MAX CONTAINERS: 1 )",
            "IMODAR ( CORES: 3 )",
            "KEY: 22( SOFTWARE KEY )",
            "VPAR SERVER ( LPR CAM: 11, EV CAM: 12, SPEED CAM : 15 )",
            "NEURAL SERVER ( LPR CAM: 11, CIDAR CAM : 35, EV CAM: 12, SPEED CAM : 15, CLASS CAM : 19, MAKE CAM : 21, COLOR CAM : 25, IO CAM : 29, DORLET CAM : 31)",
            "BBAR"}, Consult(keysFile, dialogs))
        ' A successful query must open no message box.
        Assert.Empty(dialogs)
    End Sub

    <Fact>
    Public Sub FailedQueryShowsErrorAndListsNoKey()
        Dim dialogs As New List(Of Form)
        ' Loading the missing path throws, so FindKeys returns KeysFileUnreadable and no key is
        ' listed.
        Assert.Empty(Consult(IO.Path.Combine(IO.Path.GetTempPath(), "no-such-keys.xml"), dialogs))
        Dim dialog = Assert.Single(dialogs)
        ' Mono draws the message box itself and keeps its text in this field.
        Assert.Equal("ERROR", dialog.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(dialog))
    End Sub
End Class
