Imports System.IO
Imports Mono.Data.Sqlite
Imports Xunit

' The tests change the current folder and show forms, so they run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Form1 opens TNC.mdb once for the whole process, so these tests share one folder and one
''' TNC.mdb, whose rows each test sets anew.
''' </summary>
Public Class EngBibletoDBTests
    ''' <summary>
    ''' Set once, on first use of the class, so the folder is wiped and rebuilt a single time per
    ''' test run, before any Prepare call.
    ''' </summary>
    Private Shared ReadOnly folder As String = MakeFolder()

    Private Shared Function MakeFolder() As String
        Dim folder As String = Path.Combine(Path.GetTempPath(), "EngBibletoDBTests")
        ' Deletes whatever an earlier run left, so no stale pages or database rows carry over.
        If Directory.Exists(folder) Then Directory.Delete(folder, True)
        Directory.CreateDirectory(Path.Combine(folder, "html"))
        Directory.CreateDirectory(Path.Combine(folder, "D:/Projects/PRIBETRO/WordLesson/$docs"))
        File.WriteAllText(Path.Combine(folder, "D:/Projects/PRIBETRO/WordLesson/$docs/holybible.txt"), "")
        ' Runs tnc.sql, which ships beside the test assembly, to create TNC.mdb; inFolder is
        ' passed because the shared folder field is still Nothing while this initializer runs.
        Query(File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "tnc.sql")), folder)
        Return folder
    End Function

    ''' <summary>
    ''' Opens a fresh connection per call and returns only the first column of the first row; SQLite
    ''' returns counts as Long, hence the 78L and 39L in the asserts.
    ''' </summary>
    Private Shared Function Query(sql As String, Optional inFolder As String = Nothing) As Object
        Using connection As New SqliteConnection("Data Source=" & Path.Combine(If(inFolder, folder), "TNC.mdb"))
            connection.Open()
            Return New SqliteCommand(sql, connection).ExecuteScalar()
        End Using
    End Function

    ''' <summary>
    ''' Writes pt01 … pt35, each chapter with verses 1 and 2 (the first of pt01 as given), and a row
    ''' for every verse of books 1 to 39, chapters 1 to 3.
    ''' </summary>
    Private Shared Sub Prepare(firstVerse2 As String)
        ' Most pages carry one Genesis heading, but pages 8, 9 and 25 and page 35 carry two
        ' chapter headings each.
        For file_n As Integer = 1 To 35
            Dim heads As String() = {"Genesis"}
            If {8, 9, 25}.Contains(file_n) Then heads = {"1 Chapter 1", "2 Chapter 3"}
            If file_n = 35 Then heads = {"E Chapter 1", "N Chapter 2"}
            Dim page As String = ""
            For Each head As String In heads
                ' Verse text holds {P}, {S}, a line feed and a tab, which the expected "In the
                ' beginning God" shows are stripped; page is empty only for the first head, so
                ' only pt01's first table gets firstVerse2.
                page &= "<h2>" & head & "</h2><table><tr><td class=""h"">v</td>" &
                    "<td><b>1</b> In the {P}beginning" & vbLf & vbTab & "  God</td><td>" & If(page = "" AndAlso file_n = 1, firstVerse2, "<b>2</b> And the earth;{S}") & "</td></tr></table>"
            Next
            File.WriteAllText(Path.Combine(folder, "html/pt" & file_n.ToString("00") & ".htm"), "<html><body>" & page & "</body></html>")
        Next
        Dim rows As String = ""
        For book_n As Integer = 1 To 39
            For chap_n As Integer = 1 To 3
                ' Verses 1 and 2 for every book and chapter give 39 × 3 × 2 = 234 rows;
                ' Substring(1) drops the leading comma.
                rows &= String.Format(",({0},{1},1),({0},{1},2)", book_n, chap_n)
            Next
        Next
        Query("Delete From tnc; Insert Into tnc (book_n, chap_n, verse_n) Values " & rows.Substring(1))
        ' Set last, so the form resolves its relative paths against the shared folder.
        Environment.CurrentDirectory = folder
    End Sub

    Private Shared Function Verse(book_n As Integer, chap_n As Integer, verse_n As Integer) As Object
        Return Query(String.Format("Select eng_verse From tnc Where book_n = {0} And chap_n = {1} And verse_n = {2}", book_n, chap_n, verse_n))
    End Function

    <Fact>
    Public Sub Shown_FillsCleanedVersesUnderMappedBooks()
        Prepare("<b>2</b> And the earth;{S}")
        Using form As New Eng_Bible_to_DB.Form1()
            form.Show()
        End Using
        ' 78 of the 234 rows, that is 39 chapters of two verses each, are filled.
        Assert.Equal(78L, Query("Select Count(*) From tnc Where eng_verse Is Not Null"))
        Assert.Equal(39L, Query("Select Count(Distinct book_n) From tnc Where eng_verse Is Not Null"))
        Assert.Equal("In the beginning God", Verse(1, 1, 1))
        Assert.Equal("And the earth;", Verse(1, 1, 2))
        Assert.Equal("In the beginning God", Verse(9, 3, 1))
        Assert.Equal("And the earth;", Verse(38, 1, 2))
        Assert.Equal("In the beginning God", Verse(39, 3, 1))
        Assert.Equal("In the beginning God", Verse(31, 1, 1))
        Assert.Equal("In the beginning God", Verse(32, 2, 1))
    End Sub

    ''' <summary>
    ''' A wrong verse number, a digit inside the text, or a missing database row each make the run
    ''' throw.
    ''' </summary>
    <Theory>
    <InlineData("<b>3</b> And the earth", False)>
    <InlineData("<b>2</b> And the 7 earths", False)>
    <InlineData("<b>2</b> And the earth", True)>
    Public Sub Shown_StopsAtBadVerse_KeepingEarlierRows(verse2 As String, withoutRow As Boolean)
        Prepare(verse2)
        If withoutRow Then Query("Delete From tnc Where book_n = 1 And chap_n = 1 And verse_n = 2")
        Using form As New Eng_Bible_to_DB.Form1()
            ' The throw comes out of Show, and Using still disposes the form.
            Assert.ThrowsAny(Of Exception)(Sub() form.Show())
        End Using
        Assert.Equal("In the beginning God", Verse(1, 1, 1))
        ' Only verse 1 of book 1, chapter 1 is filled, so rows written before the failure are
        ' kept.
        Assert.Equal(1L, Query("Select Count(*) From tnc Where eng_verse Is Not Null"))
    End Sub
End Class
