Imports System.IO
Imports System.Text
Imports Xunit

' Each test runs the built BookmarkGen.exe under Mono, as its users do, in a new folder.
Public Class JobTests

    ''' <summary>
    ''' One encoding writes every input and reads every output, so the byte comparison of accented
    ''' text below tests the program's own bytes and not a conversion made by the test.
    ''' </summary>
    Private Shared ReadOnly enc As Encoding = Encoding.GetEncoding(28591)
    ''' <summary>
    ''' Inputs are built with the platform's newline, and the expected outputs show where the
    ''' program drops these newlines and where it keeps them.
    ''' </summary>
    Private Shared ReadOnly nl As String = Environment.NewLine
    ''' <summary>
    ''' The program under test is looked for next to the test assembly.
    ''' </summary>
    Private Shared ReadOnly exe As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "BookmarkGen.exe")
    ''' <summary>
    ''' Every bookmarklet the program writes starts with head and ends with tail.
    ''' </summary>
    Private Const head As String = "javascript:(function () {"
    Private Const tail As String = "}) ();"

    ' Writes the files given as pairs of name and text, runs the program there and returns the folder.
    Private Shared Function Start(ParamArray files() As String) As String
        ' A random folder gives each run an empty working directory, so no run sees the files of
        ' another.
        Dim dir As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(dir)
        ' Arguments are read in pairs of name and text, so an odd count makes files(i + 1) go past
        ' the end; with no arguments nothing is written.
        For i As Integer = 0 To files.Length - 1 Step 2
            ' Creating the parent first lets names such as "Source/Math.txt" be written into a
            ' subfolder.
            Directory.CreateDirectory(Path.GetDirectoryName(Path.Combine(dir, files(i))))
            File.WriteAllText(Path.Combine(dir, files(i)), files(i + 1), enc)
        Next
        ' The path is quoted so that a space in it stays inside one argument to mono.
        Dim psi As New ProcessStartInfo("mono", """" & exe & """")
        psi.WorkingDirectory = dir
        ' Without the shell, WorkingDirectory becomes the child's current folder, which is where
        ' the program looks for its inputs.
        psi.UseShellExecute = False
        Using p As Process = Process.Start(psi)
            ' The wait is 60000 ms, so a program that hangs fails after one minute instead of
            ' blocking the run.
            Assert.True(p.WaitForExit(60000), "the program did not end by itself")
            Assert.Equal(0, p.ExitCode)
        End Using
        Return dir
    End Function

    Private Shared Function Entries(ByVal dir As String) As List(Of String)
        ' Cutting dir and one separator gives relative names; the expected lists use "/", so the
        ' check assumes a Unix separator.
        Dim names As List(Of String) = Directory.GetFileSystemEntries(dir, "*", SearchOption.AllDirectories).Select(Function(e) e.Substring(dir.Length + 1)).ToList()
        ' Ordinal order is fixed: "Bookmarks" < "Bookmarks/Independent" < "Generate.txt" <
        ' "Source".
        names.Sort(StringComparer.Ordinal)
        Return names
    End Function

    Private Shared Function Read(ByVal dir As String, ByVal name As String) As String
        Return File.ReadAllText(Path.Combine(dir, name), enc)
    End Function

    <Fact>
    Public Sub StartMakesFoldersAndWithoutEngineWritesNothing()
        ' With no inputs the program only makes its three folders.
        Assert.Equal({"Bookmarks", "Bookmarks/Independent", "Source"}, Entries(Start()))
        ' Without Engine.txt, neither a source nor Generate.txt produces any output.
        Dim dir As String = Start("Source/Math.txt", "que = [" & nl & """Q""," & nl & "];" & nl & "ans = [" & nl & """A""," & nl & "];", "Generate.txt", "var text = """";")
        Assert.Equal({"Bookmarks", "Bookmarks/Independent", "Generate.txt", "Source", "Source/Math.txt"}, Entries(dir))
    End Sub

    <Fact>
    Public Sub IndependentBookmarkletJoinsEngineAndSourceBytesUnchanged()
        Dim dir As String = Start("Engine.txt", "var e = 1;" & nl & "var f = 2;" & nl, "Source/Math.txt", "alert(""caf" & ChrW(&HE9) & ChrW(&HFF) & """);" & nl & "run ();")
        ' The engine's newlines are removed and the source follows straight after, and é and ÿ
        ' must each come back as the same byte.
        Assert.Equal(enc.GetBytes(head & "var e = 1;var f = 2;alert(""caf" & ChrW(&HE9) & ChrW(&HFF) & """);run ();" & tail), File.ReadAllBytes(Path.Combine(dir, "Bookmarks/Independent/Math Bm.txt")))
        ' No question and answer pairs: no combined quiz.
        Assert.False(File.Exists(Path.Combine(dir, "Combined.txt")))
    End Sub

    <Fact>
    Public Sub CombinedQuizTakesEachPairOnceWithBlankLineAfterFifth()
        Dim dir As String = Start("Engine.txt", "var e = 1;",
            "Source/A.txt", "que = [" & nl & """Q1""," & nl & """Q2""," & nl & """Q3""," & nl & "];" & nl & "ans = [" & nl & """A1""," & nl & """A2""," & nl & """A3""," & nl & "];",
            "Source/B.txt", "que = [" & nl & """Q3""," & nl & """Q4""," & nl & """Q5""," & nl & """Q6""," & nl & "];" & nl & "ans = [" & nl & """A3""," & nl & """A4""," & nl & """A5""," & nl & """A6""," & nl & "];")
        Dim combined As String = Read(dir, "Combined.txt")
        ' The order of the sources is the folder's, so the questions are taken in the order written.
        Dim ques As List(Of String) = combined.Split({nl}, StringSplitOptions.None).Where(Function(l) l.StartsWith("""Q")).ToList()
        ' Q3 appears in both sources but is counted once; sorting here checks only the set of six.
        Assert.Equal({"""Q1"",", """Q2"",", """Q3"",", """Q4"",", """Q5"",", """Q6"","}, ques.OrderBy(Function(q) q, StringComparer.Ordinal))
        ' Each answer is placed at its question's position, so the pairs stay aligned.
        Dim anss As List(Of String) = ques.Select(Function(q) q.Replace("Q", "A")).ToList()
        Dim lines As New List(Of String)
        ' With six entries the blank line falls between the fifth and the sixth.
        lines.Add("que = [") : lines.AddRange(ques.Take(5)) : lines.Add("") : lines.Add(ques(5)) : lines.Add("];")
        lines.Add("ans = [") : lines.AddRange(anss.Take(5)) : lines.Add("") : lines.Add(anss(5)) : lines.Add("];")
        lines.Add("run ();")
        ' Every line, the last included, ends with a newline.
        Assert.Equal(String.Join(nl, lines) & nl, combined)
        ' The bookmarklet joins the lines with nothing between them, so the blank line disappears.
        Assert.Equal(head & "var e = 1;" & String.Join("", lines) & tail, Read(dir, "Bookmarks/Combined Bm.txt"))
        ' A second question block starts a new list, and an answer with no question is passed over.
        dir = Start("Engine.txt", "var e = 1;", "Source/C.txt", "que = [" & nl & """Q1""," & nl & "];" & nl & "ans = [" & nl & """A1""," & nl & "];" & nl & "que = [" & nl & """Q2""," & nl & "];" & nl & "ans = [" & nl & """A2""," & nl & """A3""," & nl & "];")
        ' Only two pairs remain, fewer than five, so no blank line is written.
        Assert.Equal("que = [" & nl & """Q1""," & nl & """Q2""," & nl & "];" & nl & "ans = [" & nl & """A1""," & nl & """A2""," & nl & "];" & nl & "run ();" & nl, Read(dir, "Combined.txt"))
    End Sub

    <Fact>
    Public Sub GeneratorBundleEmbedsEscapedEngine()
        ' The engine holds a "<", quotes and a backslash, so the escaping can be seen.
        Dim engine As String = "if (a < ""\n"") {}"
        Dim dir As String = Start("Engine.txt", engine & nl, "Generate.txt", "var text = """";" & nl & "text += """";" & nl & "title = ""Econ Quia"";" & nl)
        ' "<" becomes "&lt;", quotes and backslashes gain a backslash, and the newline becomes \n;
        ' head goes into the first text line, tail into the second, and the title gains "
        ' Temporary".
        Dim temporary As String = "var text = ""javascript:(function () {if (a &lt; \""\\n\"") {}\n"";" & nl & "text += ""}) ();"";" & nl & "title = ""Econ Quia Temporary"";" & nl
        Assert.Equal(temporary, Read(dir, "Generate Temporary.txt"))
        Assert.Equal(head & "var text = """";text += """";title = ""Econ Quia"";" & tail, Read(dir, "Bookmarks/Generate/Generate Bm.txt"))
        ' The temporary bookmarklet is the temporary text with its newlines removed.
        Assert.Equal(head & temporary.Replace(nl, "") & tail, Read(dir, "Bookmarks/Generate/Generate Temporary Bm.txt"))
        Assert.True(Directory.Exists(Path.Combine(dir, "Bookmarks/Generate/Source")))
        Assert.Equal(engine & nl, Read(dir, "Bookmarks/Generate/Engine.txt"))
        ' The bundle must carry an exact copy of the program.
        Assert.Equal(File.ReadAllBytes(exe), File.ReadAllBytes(Path.Combine(dir, "Bookmarks/Generate/BookmarkGen.exe")))
    End Sub

End Class
