' Turns the Hebrew-lettered entries of an HTML document into Word bookmarks and saves the result
' as a second file. When the form is first shown, the Word control loads TM.htm and the
' letter-to-number tables are filled. A formatting-only search then walks the body-text paragraphs
' one at a time. The first word of each is read as a Hebrew numeral by get_Taryag, and two
' bookmarks, one named by number and one by the letters, are placed on it. The copy is saved only
' if each number from 1 to 613 appeared exactly once.
Option Explicit On 

Public Class Taryag_links

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    ''' <summary>
    ''' Index i holds the numeral for i+1, so "א" maps to 1 and "צט" to 99; Init_heb_numbers_array
    ''' relies on this order.
    ''' </summary>
    Dim heb_numbers_array() As String = {"א", "ב", "ג", "ד", "ה", "ו", "ז", "ח", "ט", "י", "יא", "יב", "יג", "יד", "טו", "טז", "יז", "יח", "יט", "כ" _
                                          , "כא", "כב", "כג", "כד", "כה", "כו", "כז", "כח", "כט", "ל", "לא", "לב", "לג", "לד", "לה", "לו", "לז", "לח", "לט" _
                                          , "מ", "מא", "מב", "מג", "מד", "מה", "מו", "מז", "מח", "מט", "נ", "נא", "נב", "נג", "נד", "נה", "נו", "נז", "נח", "נט" _
                                          , "ס", "סא", "סב", "סג", "סד", "סה", "סו", "סז", "סח", "סט", "ע", "עא", "עב", "עג", "עד", "עה", "עו", "עז", "עח", "עט" _
                                          , "פ", "פא", "פב", "פג", "פד", "פה", "פו", "פז", "פח", "פט", "צ", "צא", "צב", "צג", "צד", "צה", "צו", "צז", "צח", "צט"}
    Dim heb_numbers_hash As New Hashtable
    ''' <summary>
    ''' Letters for 100, 200, 300 and 400, in that order.
    ''' </summary>
    Dim heb_hundreds_array() As String = {"ק", "ר", "ש", "ת"}
    Dim heb_hundreds_hash As New Hashtable()
    ''' <summary>
    ''' Set in the Shown handler; the search and the word extraction both move this one Word
    ''' selection.
    ''' </summary>
    Dim Selection As Word.Selection
    ''' <summary>
    ''' Maps each computed number to its letters; Add throws on a repeated number, so a duplicate
    ''' entry stops the scan.
    ''' </summary>
    Private taryag_hash As New Hashtable
    ''' <summary>
    ''' Must run once before get_Taryag; a second call would throw because Hashtable.Add rejects
    ''' keys already present.
    ''' </summary>
    Private Sub Init_heb_numbers_array()
        For i As Integer = 0 To heb_numbers_array.Length - 1
            heb_numbers_hash.Add(heb_numbers_array(i), i + 1)
        Next
        For i As Integer = 0 To heb_hundreds_array.Length - 1
            heb_hundreds_hash.Add(heb_hundreds_array(i), (i + 1) * 100)
        Next
    End Sub

    ''' <summary>
    ''' Splits the string into the longest ending found in the 1 to 99 table and a leading run of
    ''' hundreds letters, then sums them. Example "תריג": "ג" and "יג" are found but "ריג" is not,
    ''' so the ending gives 13, then ת adds 400 and ר adds 200, giving 613.
    ''' </summary>
    Public Function get_Taryag(ByVal taryag As String) As Integer
        Dim taryag_number_per_word As Integer
        Dim suffix_length As Integer
        Dim i As Integer
        suffix_length = 1
        Do
            ' Grows the ending one letter at a time until it is no longer a known numeral.
            If Not heb_numbers_hash.Contains(taryag.Substring(taryag.Length - suffix_length, suffix_length)) Then
                Exit Do
            Else
                suffix_length += 1
                ' The whole string is a known numeral, so it is returned before Substring could
                ' run past the start.
                If suffix_length - 1 = taryag.Length Then
                    Return CInt(heb_numbers_hash.Item(taryag))
                End If
            End If
        Loop
       
        ' Steps back to the last length that matched; if even the final letter was unknown this
        ' becomes 0, and the empty lookup gives 0.
        suffix_length -= 1
        taryag_number_per_word = CInt(heb_numbers_hash.Item(taryag.Substring(taryag.Length - suffix_length, suffix_length)))
        If suffix_length <> taryag.Length Then
            ' Every letter before the ending is taken as a hundreds value.
            For i = 0 To taryag.Length - suffix_length - 1
                taryag_number_per_word += heb_hundreds_hash.Item(taryag.Substring(i, 1))
                If i = taryag.Length Then Return taryag_number_per_word
            Next
        End If

        Return taryag_number_per_word
    End Function

    Private Sub Taryag_links_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown

        ' Reads from, and later writes to, the process working directory.
        WinWordControl1.LoadDocument(Environment.CurrentDirectory & "\TM.htm")
        Selection = WinWordControl1.wd.Selection
        Init_heb_numbers_array()

        ' Starts the search one line below the top of the document.
        Selection.EndKey(Word.WdUnits.wdStory)
        Selection.HomeKey(Word.WdUnits.wdStory)
        Selection.MoveDown(Word.WdUnits.wdLine, 1)

        Dim first_found As Boolean
        Dim second_found As Boolean
        Dim taryag As String
        Dim Taryag_number As Integer
        Do
            Selection.Find.ClearFormatting()
            ' An empty search text with Format on matches by formatting alone, so each Execute
            ' selects the next stretch at body-text outline level.
            With Selection.Find.ParagraphFormat
                .SpaceBeforeAuto = False
                .SpaceAfterAuto = False
                .OutlineLevel = Word.WdOutlineLevel.wdOutlineLevelBodyText
            End With
            With Selection.Find
                .Text = ""
                .Replacement.Text = ""
                .Forward = True
                .Wrap = Word.WdFindWrap.wdFindAsk
                .Format = True
                .MatchCase = False
                .MatchWholeWord = False
                .MatchKashida = False
                .MatchDiacritics = False
                .MatchAlefHamza = False
                .MatchControl = False
                .MatchWildcards = False
                .MatchSoundsLike = False
                .MatchAllWordForms = False
            End With
            ' The same search runs twice per pass; the loop ends unless both succeed.
            first_found = Selection.Find.Execute()

            With Selection.Find
                second_found = .Execute()
            End With
            If Not first_found Or Not second_found Then Exit Do
            ' Steps left from the match, extends one word to the right, then drops the last
            ' character so the trailing space stays out of the name.
            Selection.MoveLeft(Word.WdUnits.wdCharacter, 1)
            Selection.MoveRight(Word.WdUnits.wdWord, 1, Word.WdMovementType.wdExtend)
            Selection.MoveLeft(Word.WdUnits.wdCharacter, 1, Word.WdMovementType.wdExtend)
            taryag = Selection.Text.Trim
            ' These words are skipped without a bookmark, and "כחול" ends the scan.
            If taryag = "[" Or taryag = "" Or taryag = "חטא" Then
            ElseIf taryag = "כחול" Then
                Exit Do
            Else
                Taryag_number = get_Taryag(taryag)
                With WinWordControl1.wd.ActiveDocument.Bookmarks
                    ' Both bookmarks cover the same range, so a link can target the entry by its
                    ' number or by its letters.
                    .Add("Tryg_" & Taryag_number, Selection.Range)
                    .Add(taryag, Selection.Range)
                End With
                taryag_hash.Add(Taryag_number, taryag)
            End If


        Loop
        ' Otherwise an exception is thrown and TM2.htm is not written.
        If taryag_hash.Count <> 613 Then
            Throw New Exception()
        End If
        For i As Integer = 1 To 613
            If Not taryag_hash.Contains(i) Then
                Throw New Exception
            End If
        Next
        WinWordControl1.document.SaveAs(Environment.CurrentDirectory & "\TM2.htm")
        WinWordControl1.document.Close()
    End Sub

End Class
