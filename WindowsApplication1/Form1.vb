''' <summary>
''' Once the form is shown, this code loads a Word document into the form's Word control and walks a
''' table in it cell by cell through Word's Selection. It searches for a fixed word, steps back two
''' cells and then reads fixed-size groups of cells. Each pass reads three leading cells and then
''' eighteen cells, which parseCheckMark turns into flags. One more cell decides whether to stop.
''' The application exits after a message, both when loading fails and when the walk ends.
''' </summary>
Public Class Form1
    ''' <summary>
    ''' Parsing runs once, after the form and its Word control are first displayed.
    ''' </summary>
    Private Sub Form1_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        ' ParseDocument always ends in Application.Exit, whether it succeeds or fails, so the form
        ' closes after this call.
        ParseDocument()
    End Sub

#Region "Parsing Code"

    Private Sub ParseDocument()
        Dim document As String

        ' The path is built three directory levels above the current working directory, so it
        ' resolves only relative to where the program is started.
        document = Environment.CurrentDirectory & "\..\..\..\Tehilim\תהילים.doc"

        Dim obj As Object

        Try
            WinWordControl.LoadDocument(document)
        Catch ex As Exception
            MessageBox.Show("טעינת הקובץ נכשלה")
            Application.Exit()
            ' Application.Exit does not stop the current method, so the Return is needed to keep
            ' the code below from running against a document that never loaded.
            Return
        End Try

        WinWordControl.wd.ActiveWindow.View.Type = Word.WdViewType.wdWebView

        obj = WinWordControl.wd.Selection
        ' Moving to the end and then home over the whole story collapses the selection at the
        ' document start, so the forward search begins from the top.
        obj.EndKey(Word.WdUnits.wdStory)
        obj.HomeKey(Word.WdUnits.wdStory)

        ' Clearing formatting and setting every option below turns this into a plain text match
        ' that ignores Find settings left over in the Word session.
        obj.Find.ClearFormatting()
        With obj.Find
            .Text = "אשרי"
            .Replacement.Text = ""
            .Forward = True
            .Wrap = Word.WdFindWrap.wdFindContinue
            .Format = False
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
        obj.Find.Execute()

        ' Two cell moves left put the selection on the first of the three leading cells, so the
        ' matched cell is the third cell that each pass reads.
        obj.MoveLeft(Word.WdUnits.wdCell)

        obj.MoveLeft(Word.WdUnits.wdCell)

        Dim chr As Object

        Dim done As Boolean = False

        ' Each pass reads 21 cells and, unless it stops, steps past a 22nd. For example, a pass
        ' starting at cell c reads c through c+20, tests c+21 and begins the next pass at c+22.
        Do
            chr = obj.Text()
            obj.MoveRight(Word.WdUnits.wdCell)

            chr = obj.Text()
            obj.MoveRight(Word.WdUnits.wdCell)

            chr = obj.Text()
            obj.MoveRight(Word.WdUnits.wdCell)

            ' These eighteen flags are true only for cells whose text is exactly "(".
            Dim ch1 As Boolean = parseCheckMark(obj.Text())
            obj.MoveRight(Word.WdUnits.wdCell)
            Dim ch2 As Boolean = parseCheckMark(obj.Text())
            obj.MoveRight(Word.WdUnits.wdCell)
            Dim ch3 As Boolean = parseCheckMark(obj.Text())
            obj.MoveRight(Word.WdUnits.wdCell)
            Dim ch4 As Boolean = parseCheckMark(obj.Text())
            obj.MoveRight(Word.WdUnits.wdCell)
            Dim ch5 As Boolean = parseCheckMark(obj.Text())
            obj.MoveRight(Word.WdUnits.wdCell)
            Dim ch6 As Boolean = parseCheckMark(obj.Text())
            obj.MoveRight(Word.WdUnits.wdCell)
            Dim ch7 As Boolean = parseCheckMark(obj.Text())
            obj.MoveRight(Word.WdUnits.wdCell)
            Dim ch8 As Boolean = parseCheckMark(obj.Text())
            obj.MoveRight(Word.WdUnits.wdCell)
            Dim ch9 As Boolean = parseCheckMark(obj.Text())
            obj.MoveRight(Word.WdUnits.wdCell)
            Dim ch10 As Boolean = parseCheckMark(obj.Text())
            obj.MoveRight(Word.WdUnits.wdCell)
            Dim ch11 As Boolean = parseCheckMark(obj.Text())
            obj.MoveRight(Word.WdUnits.wdCell)
            Dim ch12 As Boolean = parseCheckMark(obj.Text())
            obj.MoveRight(Word.WdUnits.wdCell)
            Dim ch13 As Boolean = parseCheckMark(obj.Text())
            obj.MoveRight(Word.WdUnits.wdCell)
            Dim ch14 As Boolean = parseCheckMark(obj.Text())
            obj.MoveRight(Word.WdUnits.wdCell)
            Dim ch15 As Boolean = parseCheckMark(obj.Text())
            obj.MoveRight(Word.WdUnits.wdCell)
            Dim ch16 As Boolean = parseCheckMark(obj.Text())
            obj.MoveRight(Word.WdUnits.wdCell)
            Dim ch17 As Boolean = parseCheckMark(obj.Text())
            obj.MoveRight(Word.WdUnits.wdCell)
            Dim ch18 As Boolean = parseCheckMark(obj.Text())
            obj.MoveRight(Word.WdUnits.wdCell)

            Dim nextParen As Object = obj.Text()
            Dim nextIsCheck As Boolean = False

            ' The loop ends when this cell's text is exactly "x", or in the table's last row, past
            ' which moving right would add rows. Otherwise the cursor steps past it, so the next
            ' pass starts one cell further on.
            If (nextParen = "x") Or obj.Information(Word.WdInformation.wdEndOfRangeRowNumber) = obj.Information(Word.WdInformation.wdMaximumNumberOfRows) Then
                done = True
            Else
                nextIsCheck = parseCheckMark(nextParen)
                obj.MoveRight(Word.WdUnits.wdCell)
            End If

        Loop Until done

        MessageBox.Show("הפעולה הושלמה")
        Application.Exit()
        Return


    End Sub


    Private Sub StartButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    ''' <summary>
    ''' The comparison is exact, so surrounding spaces or any other characters give False, and
    ''' Nothing compares as an empty string and also gives False.
    ''' </summary>
    Private Function parseCheckMark(ByVal str As String) As Boolean
        Return str = "("
    End Function

#End Region



End Class
