' Fills the eng_verse column of the tnc table in an Access database with English verse text, one
' parameterised UPDATE per verse through Save_verse. RunIt runs when the form is shown. It walks
' 35 HTML files, maps each file number plus an optional heading suffix to a book number, and reads
' verse text from the table after each h2 heading. ImportHolyBibleText parses a plain-text file
' instead, using the shared reader, line and m fields that Skip_Empty_Lines also advances. Parse
' steps that meet an unexpected layout throw.
Imports System.Text.RegularExpressions
Imports System.IO
Imports System.Data.OleDb
Imports HtmlAgilityPack

Public Class Form1
  ''' <summary>
  ''' Field initialiser: constructing the form opens this file, so it must exist even though only
  ''' ImportHolyBibleText reads from it.
  ''' </summary>
  Dim reader As StreamReader = New StreamReader("D:\Projects\PRIBETRO\WordLesson\$docs\holybible.txt")
  ''' <summary>
  ''' Holds the current trimmed line and is shared by ImportHolyBibleText and Skip_Empty_Lines;
  ''' after Skip_Empty_Lines returns, it holds the first non-blank line.
  ''' </summary>
  Dim line As String = Nothing
  Dim m As Match

  ''' <summary>
  ''' Counts the updates that succeed across all Save_verse calls.
  ''' </summary>
  Dim total_verses As Integer = 0

  Private Sub ImportHolyBibleText(ByVal sender As Object, ByVal e As EventArgs)
    ' The file opens with a list of part names, one per line. The list ends at the first line
    ' holding anything other than word characters and whitespace; a blank line also ends it,
    ' because the + needs at least one character.
    Dim lines As New List(Of String)()
    Do
      line = reader.ReadLine().Trim()
      m = Regex.Match(line, "^[\w\d\s]+$")
      If Not m.Success Then
        Exit Do
      End If
      lines.Add(line)
    Loop While True
    Dim part_names As String() = lines.ToArray()

    Dim part_n As Integer = 0
    While part_n < part_names.Length
      ' Each part begins, after blank lines, with its name again as a heading, and a mismatch with
      ' the list throws.
      Skip_Empty_Lines()

      part_n += 1
      If part_names(part_n - 1) <> line Then
        Throw New Exception()
      End If
      Dim chap_n As Integer = 1
      Dim verse_n As Integer = 0
      ' Set to 1 while a psalm's unnumbered first line has taken verse 1, so the numbered verses
      ' of that chapter shift up by one.
      Dim psalm_part_is_exist As Integer = 0
      Do
        line = reader.ReadLine().Trim()
        ' Part 19 has extra layout: optional Book headings in Roman numerals, Psalm N headings,
        ' and text lines that start without a number.
        If part_n = 19 Then
          Dim psalm_context_is_exist As Boolean = False
          If Regex.IsMatch(line, "^Book [IV]+") Then
            Skip_Empty_Lines()
            psalm_context_is_exist = True
          End If
          ' Expects the next psalm number, which is chap_n before any verse is saved and chap_n +
          ' 1 after that. For example, once 3:8 is saved the heading must read Psalm 4.
          If Regex.IsMatch(line, String.Format("^Psalm\s+{0}", If(verse_n = 0, chap_n, chap_n + 1))) Then
            line = reader.ReadLine().Trim()
            psalm_context_is_exist = True
          End If
          ' A line that does not start with a digit is saved as verse 1 of the psalm.
          If Regex.IsMatch(line, "^[^\d]") Then
            ' Past the first psalm, chap_n still holds the previous one.
            If psalm_context_is_exist And verse_n > 0 Then chap_n += 1
            verse_n = 1
            Save_verse(part_n, chap_n, verse_n, line)
            psalm_part_is_exist = 1
            Continue Do
          ElseIf psalm_context_is_exist Then
            psalm_part_is_exist = 0
          End If
        End If

        ' Blank lines inside part 19 are skipped except in chapter 150, where a blank line falls
        ' through, fails the verse pattern and ends the part.
        If part_n = 19 And chap_n <> 150 And Regex.IsMatch(line, "^\s*$") Then
          Skip_Empty_Lines()
          Continue Do
        End If

        m = Regex.Match(line, "^(?<c>\d+):(?<v>\d+)\s+(?<txt>.+)$")
        If Not m.Success Then
          Exit Do
        End If

        Dim verse_txt_ As String = m.Groups("txt").Value
        Dim chap_n_ As Integer = m.Groups("c").Value
        If chap_n <> chap_n_ Then
          psalm_part_is_exist = 0
        End If
        Dim verse_n_ As Integer = CInt(m.Groups("v").Value) + psalm_part_is_exist
        ' Only the next verse of the same chapter, or the first verse of the next chapter, is
        ' accepted; anything else throws.
        If Not ((chap_n_ = chap_n And verse_n_ = verse_n + 1) Or (chap_n_ = chap_n + 1 And verse_n_ = 1 + psalm_part_is_exist)) Then
          Throw New Exception()
        End If

        chap_n = chap_n_
        verse_n = verse_n_

        Save_verse(part_n, chap_n, verse_n, verse_txt_)
      Loop While True
      Skip_Empty_Lines()
      ' The first non-blank line after the verses must read End of followed by the part name.
      m = Regex.Match(line, String.Format("^End of {0}$", part_names(part_n - 1)))
      If Not m.Success Then
        Throw New Exception()
      End If
    End While
    If part_n <> part_names.Length Then
      Throw New Exception()
    End If
  End Sub

  ''' <summary>
  ''' Reads lines until it finds a non-blank one and leaves it trimmed in line for the caller.
  ''' </summary>
  Public Sub Skip_Empty_Lines()
    Do
      line = reader.ReadLine().Trim()
      m = Regex.Match(line, "^\s*$")
      If Not m.Success Then
        Exit Do
      End If
    Loop While True
  End Sub

  ''' <summary>
  ''' Writes one verse into an existing row keyed by book, chapter and verse numbers. OLE DB binds
  ''' parameters by position, so the order of the AddWithValue calls must match the placeholders in
  ''' the SQL.
  ''' </summary>
  Sub Save_verse(book_n As Integer, chap_n As Integer, verse_n As Integer, verse_txt As String)
    Dim cmd As OleDbCommand = get_new_command()
    cmd.CommandText = "Update tnc Set eng_verse = @verse Where book_n = @book_n And chap_n = @chap_n And verse_n = @verse_n"
    With cmd.Parameters
      .AddWithValue("@verse", verse_txt)
      .AddWithValue("@book_n", book_n)
      .AddWithValue("@chap_n", chap_n)
      .AddWithValue("@verse_n", verse_n)
    End With
    Dim ra As Integer = cmd.ExecuteNonQuery()
    ' Exactly one row must match, so a missing or duplicated key throws.
    If ra <> 1 Then
      Throw New Exception()
    End If
    total_verses += 1
  End Sub

  Private Sub RunIt(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Shown
    For file_n As Integer = 1 To 35
      Dim doc As New HtmlDocument()
      Dim file_name As String = file_n.ToString("00")
      doc.LoadHtml(My.Computer.FileSystem.ReadAllText(String.Format("html/pt{0}.htm", file_name)))
      Dim heads As HtmlNodeCollection = doc.DocumentNode.SelectNodes("//h2")

      For head_n As Integer = 1 To heads.Count
        Dim head As HtmlNode = heads(head_n - 1)
        ' By default the chapter number is the heading's position in the file.
        Dim chap_n As Integer = head_n

        ' A heading that names a suffix 1, 2, E or N and a chapter number overrides that default,
        ' and the suffix is added to the file number. For example, file 08 with a heading 2
        ' Chapter 5 gives key 082 and chapter 5.
        m = Regex.Match(head.InnerText, "(?<book_part>[12EN])\s+Chapter\s+(?<chap_n>\d+)")
        Dim file_name_ As String = file_name
        If m.Success Then
          file_name_ = file_name + m.Groups("book_part").Value
          chap_n = m.Groups("chap_n").Value
        End If


        Dim book_n_ As Integer

        ' Keys are two-digit file numbers, or a file number plus a suffix where one file holds two
        ' books; an unknown key throws with the key as its message.
        Select Case file_name_
          Case "01"
            book_n_ = 1
          Case "02"
            book_n_ = 2
          Case "03"
            book_n_ = 3
          Case "04"
            book_n_ = 4
          Case "05"
            book_n_ = 5
          Case "06"
            book_n_ = 6
          Case "07"
            book_n_ = 7
          Case "081"
            book_n_ = 8
          Case "082"
            book_n_ = 9
          Case "091"
            book_n_ = 10
          Case "092"
            book_n_ = 11
          Case "10"
            book_n_ = 12
          Case "11"
            book_n_ = 13
          Case "12"
            book_n_ = 14
          Case "13"
            book_n_ = 15
          Case "14"
            book_n_ = 16
          Case "15"
            book_n_ = 17
          Case "16"
            book_n_ = 18
          Case "17"
            book_n_ = 19
          Case "18"
            book_n_ = 20
          Case "19"
            book_n_ = 21
          Case "20"
            book_n_ = 22
          Case "21"
            book_n_ = 23
          Case "22"
            book_n_ = 24
          Case "23"
            book_n_ = 25
          Case "24"
            book_n_ = 26
          Case "251"
            book_n_ = 38
          Case "252"
            book_n_ = 39
          Case "26"
            book_n_ = 27
          Case "27"
            book_n_ = 29
          Case "28"
            book_n_ = 28
          Case "29"
            book_n_ = 34
          Case "30"
            book_n_ = 33
          Case "31"
            book_n_ = 36
          Case "32"
            book_n_ = 35
          Case "33"
            book_n_ = 37
          Case "34"
            book_n_ = 30
          Case "35E"
            book_n_ = 31
          Case "35N"
            book_n_ = 32
          Case Else
            Throw New Exception(file_name_)
        End Select


        Dim vn_table As HtmlNode = head.SelectSingleNode("./following-sibling::table")

        ' Verse cells are the td siblings that follow a td with class h, inside the first table
        ' after the heading.
        Dim vns As HtmlNodeCollection = vn_table.SelectNodes(".//td[@class=""h""]/following-sibling::td")

        For verse_n As Integer = 1 To vns.Count
          Dim vn As HtmlNode = vns(verse_n - 1)
          ' Each cell's bold number must equal its position, so the verses are read as 1, 2, 3 in
          ' order.
          If vn.SelectSingleNode("./b").InnerText <> verse_n.ToString() Then
            Throw New Exception()
          End If
          m = Regex.Match(vn.InnerText, verse_n.ToString() + "\s+(?<v>.+)$", RegexOptions.Singleline)
          If Not m.Success Then
            Throw New Exception()
          End If

          Dim verse_txt As String = m.Groups("v").Value

          ' Removes a single capital letter in braces, then collapses runs of whitespace into one
          ' space.
          verse_txt = Regex.Replace(verse_txt, "{[A-Z]}", "")
          verse_txt = Regex.Replace(verse_txt, "[\s ]+", " ").Trim()
          ' Only letters, whitespace and common punctuation may remain; digits or other symbols
          ' throw.
          If Not Regex.IsMatch(verse_txt, "^[a-zA-Z\.,;:'\-\[\]?!\s]+$") Then
            Throw New Exception()
          End If
          Save_verse(book_n_, chap_n, verse_n, verse_txt)
        Next
      Next
    Next
  End Sub


  ''' <summary>
  ''' One connection is opened on first use and kept open for every command the form creates.
  ''' </summary>
  Shared connection As OleDbConnection = Nothing
  Public Shared Function get_new_command() As OleDbCommand
    If connection Is Nothing Then
      connection = New OleDbConnection()
      ' With a relative Data Source, the Jet provider resolves TNC.mdb against the working
      ' directory.
      connection.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0; Data Source=TNC.mdb"
      connection.Open()
    End If
    Dim cmd As OleDbCommand = connection.CreateCommand()
    cmd.Connection = connection
    Return cmd
  End Function
End Class
