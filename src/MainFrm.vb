' Builds JavaScript bookmarklet files from text sources when the form loads, then ends the
' application. Load calls initialize, enumerate, writeCombined and writeGenerate in that order:
' initialize must run first because it fills the path fields. enumerate wraps each Source file
' with Engine.txt and collects question/answer pairs into qa. writeCombined turns qa into one
' merged source. writeGenerate builds a Generate variant that embeds the escaped engine text.
Imports System.IO

Public Class MainFrm

	Private path As String
	Private prefB As String = "Bookmarks\"
	Private prefS As String = "Source\"
	Private prefI As String = "Bookmarks\Independent\"
	Private prefG As String = "Bookmarks\Generate\"
	Private eng As String = "Engine"
	Private comb As String = "Combined"
	Private gen As String = "Generate"
	Private genC As String = "Generate Temporary"
	Private surfM As String = "BookmarkGen.exe"
	Private surf As String = ".txt"
	Private surfB As String = " Bm.txt"
	Private fe As String
	Private fc As String
	Private fg As String
	Private fgc As String
	Private fcb As String
	Private fgb As String
	Private fgcb As String
	''' <summary>
	''' One encoding is shared by every reader and writer, so input and output text use the same
	''' byte mapping.
	''' </summary>
	Private enc As Text.Encoding = System.Text.Encoding.GetEncoding(28591)
	''' <summary>
	''' Accumulated by run across all Source files, with no duplicate pairs; writeCombined reads it
	''' afterwards.
	''' </summary>
	Private qa As New List(Of Item)
	Private que As String = ""
	Private ans As String = ""

	Private Sub MainFrm_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
		initialize()
		enumerate()
		writeCombined()
		writeGenerate()

		End
	End Sub

	''' <summary>
	''' Paths are absolute and end with a backslash; for example, a current directory of C:\App
	''' gives fe = C:\App\Engine.txt and fcb = C:\App\Bookmarks\Combined Bm.txt.
	''' </summary>
	Public Sub initialize()
		path = Directory.GetCurrentDirectory()
		If Not path.EndsWith("\") Then
			path = path & "\"
		End If
		fe = path & eng & surf
		fc = path & comb & surf
		fg = path & gen & surf
		fgc = path & genC & surf
		fcb = path & prefB & comb & surfB
		fgb = path & prefG & gen & surfB
		fgcb = path & prefG & genC & surfB
		Dim dr As DirectoryInfo = New DirectoryInfo(path & prefS)
		If Not dr.Exists Then
			dr.Create()
		End If
		Dim dr0 As DirectoryInfo = New DirectoryInfo(path & prefB)
		If Not dr0.Exists Then
			dr0.Create()
		End If
		Dim dr1 As DirectoryInfo = New DirectoryInfo(path & prefI)
		If Not dr1.Exists Then
			dr1.Create()
		End If
	End Sub

	''' <summary>
	''' For example, Source\Math.txt becomes Bookmarks\Independent\Math Bm.txt; Replace removes
	''' every ".txt" in the name, not only the extension.
	''' </summary>
	Public Sub enumerate()
		Dim dr As DirectoryInfo = New DirectoryInfo(path & prefS)
		For Each fi As FileInfo In dr.EnumerateFiles("*" & surf)
			run(fi.FullName, path & prefI & fi.Name.Replace(surf, "") & surfB)
		Next
	End Sub

	''' <summary>
	''' Skipped when no pairs were collected. A blank line follows every fifth entry, so 12 items
	''' get blank lines after the 5th and 10th.
	''' </summary>
	Public Sub writeCombined()
		If Not qa.Count = 0 Then
			Dim sw As StreamWriter = New StreamWriter(fc, False, enc)
			sw.WriteLine("que = [")
			For i As Integer = 1 To qa.Count
				sw.WriteLine(qa(i - 1).que)
				If i Mod 5 = 0 Then
					sw.WriteLine()
				End If
			Next
			sw.WriteLine("];")
			sw.WriteLine("ans = [")
			For i As Integer = 1 To qa.Count
				sw.WriteLine(qa(i - 1).ans)
				If i Mod 5 = 0 Then
					sw.WriteLine()
				End If
			Next
			sw.WriteLine("];")
			sw.WriteLine("run ();")
			sw.Close()
			' isNormal is False so this merged file's pairs are not parsed back into qa.
			run(fc, fcb, False)
		End If
	End Sub

	''' <summary>
	''' Backslashes are escaped first, so the backslashes added for quotes are not doubled.
	''' </summary>
	Public Function translate(ByVal a As String) As String
		Return a.Replace("\", "\\").Replace("""", "\""").Replace("<", "&lt;")
	End Function

	''' <summary>
	''' Requires both Generate.txt and Engine.txt; otherwise nothing is written or copied.
	''' </summary>
	Public Sub writeGenerate()
		If Not File.Exists(fg) Or Not File.Exists(fe) Then
			Return
		End If
		Dim dr0 As DirectoryInfo = New DirectoryInfo(path & prefG)
		If Not dr0.Exists Then
			dr0.Create()
		End If
		Dim dr As DirectoryInfo = New DirectoryInfo(path & prefG & prefS)
		If Not dr.Exists Then
			dr.Create()
		End If
		Dim preLine As String = ""
		Dim line As String = ""
		Dim sr As StreamReader = New StreamReader(fe, enc)
		' The engine lines are joined with literal \n escapes into one JavaScript string
		' assignment, which replaces the empty text placeholder.
		preLine = preLine & "var text = ""javascript:(function () {"
		Do
			line = sr.ReadLine()
			If Not line Is Nothing Then
				preLine = preLine & translate(line) & "\n"
			End If
		Loop Until line Is Nothing
		preLine = preLine & """;"
		sr.Close()
		Dim sw As StreamWriter = New StreamWriter(fgc, False, enc)
		sr = New StreamReader(fg, enc)
		Do
			line = sr.ReadLine()
			If Not line Is Nothing Then
				' Each replacement touches only lines containing that exact placeholder; other
				' lines pass through unchanged.
				sw.WriteLine(line.Replace("var text = """";", preLine).Replace("text += """";", "text += ""}) ();"";").Replace("""Econ Quia""", """Econ Quia Temporary"""))
			End If
		Loop Until line Is Nothing
		sr.Close()
		sw.Close()
		runBookmark(fg, fgb)
		runBookmark(fgc, fgcb)
		File.Copy(fe, path & prefG & eng & surf, True)
		File.Copy(Application.ExecutablePath, path & prefG & surfM, True)
	End Sub

	''' <summary>
	''' Line breaks are dropped, so each source line must stand on its own as JavaScript once
	''' concatenated.
	''' </summary>
	Public Sub runBookmark(ByVal fa As String, ByVal fb As String)
		If Not File.Exists(fa) Then
			Return
		End If

		Dim line As String = ""
		Dim sr As StreamReader = New StreamReader(fa, enc)
		Dim sw As StreamWriter = New StreamWriter(fb, False, enc)
		sw.Write("javascript:(function () {")
		Do
			line = sr.ReadLine()
			If Not line Is Nothing Then
				sw.Write(line)
			End If
		Loop Until line Is Nothing
		sr.Close()
		sw.Write("}) ();")
		sw.Close()
	End Sub

	''' <summary>
	''' Writes Engine.txt followed by fa as one line. In normal mode it tracks s (0 none, 1
	''' questions, 2 answers) and pairs the i-th quoted answer with the i-th quoted question.
	''' Answers beyond the question count are ignored.
	''' </summary>
	Public Sub run(ByVal fa As String, ByVal fb As String, Optional ByVal isNormal As Boolean = True)
		If Not File.Exists(fa) Or Not File.Exists(fe) Then
			Return
		End If

		Dim line As String = ""
		Dim sr As StreamReader = New StreamReader(fe, enc)
		Dim sw As StreamWriter = New StreamWriter(fb, False, enc)
		Dim s As Integer = 0
		Dim i As Integer = 0
		sw.Write("javascript:(function () {")
		Do
			line = sr.ReadLine()
			If Not line Is Nothing Then
				sw.Write(line)
			End If
		Loop Until line Is Nothing
		sr.Close()

		sr = New StreamReader(fa, enc)
		Dim qu As List(Of String) = New List(Of String)
		Do
			line = sr.ReadLine()
			If Not line Is Nothing Then
				sw.Write(line)
				If isNormal Then
					If line.[Equals]("que = [") Then
						i = 0
						s = 1
						qu.Clear()
					ElseIf line.[Equals]("ans = [") Then
						i = 0
						s = 2
					ElseIf line.Length > 0 AndAlso line.Substring(0, 1) = """" Then
						If s = 1 Then
							qu.Add(line)
						ElseIf s = 2 AndAlso i < qu.Count Then
							Dim a As Item = New Item(qu(i), line)
							' IndexOf uses Item.Equals, so a pair matching an existing question
							' and answer is not added again.
							If qa.IndexOf(a) < 0 Then
								qa.Add(a)
							End If
							i = i + 1
						End If
					End If
				End If
			End If
		Loop Until line Is Nothing
		sr.Close()
		sw.Write("}) ();")
		sw.Close()
	End Sub

	Public Class Item
		Public que As String = ""
		Public ans As String = ""

		Public Sub New(ByVal _que As String, Optional ByVal _ans As String = "")
			que = _que
			ans = _ans
		End Sub

		''' <summary>
		''' Two items are equal only when both question and answer text match; any non-Item object
		''' gives False through the caught cast failure.
		''' </summary>
		Public Overrides Function [Equals](ByVal obj As Object) As Boolean
			Try
				Dim item As Item = CType(obj, Item)
				Return que.[Equals](item.que) And ans.[Equals](item.ans)
			Catch inve As InvalidCastException
				Return False
			End Try
		End Function

	End Class

End Class
