' Stand-in for Microsoft Word, which is not on these machines and has no COM here: the selection
' of a document and its Find, with only the members this project calls.
Namespace Word

    ''' <summary>A start and an end in the document's text.</summary>
    Public Class Selection
        Friend ReadOnly Document As Document
        Public Start, [End] As Integer
        Public ReadOnly Find As New Find(Me)

        Friend Sub New(document As Document)
            Me.Document = document
        End Sub

        Public ReadOnly Property Text As String
            Get
                Return Document.Text.Substring(Start, [End] - Start)
            End Get
        End Property

        Public ReadOnly Property Range As Range
            Get
                Return New Range With {.Start = Start, .End = [End]}
            End Get
        End Property

        ''' <summary>
        ''' The row of the table cell that holds the selection's end, or that table's row count; -1
        ''' outside a table.
        ''' </summary>
        Public ReadOnly Property Information(Type As WdInformation) As Object
            Get
                Dim index As Integer = Document.CountStartingBy(Document.Cells, [End]) - 1
                If index < 0 OrElse Document.Cells(index).End <= [End] Then Return -1
                Return If(Type = WdInformation.wdEndOfRangeRowNumber, Document.Cells(index).Row, Document.Cells(index).Rows)
            End Get
        End Property

        ''' <summary>With wdStory, collapses to the start.</summary>
        Public Sub HomeKey(Unit As WdUnits)
            Start = 0
            [End] = 0
        End Sub

        ''' <summary>With wdStory, collapses to the end.</summary>
        Public Sub EndKey(Unit As WdUnits)
            Start = Document.Text.Length
            [End] = Start
        End Sub

        ''' <summary>
        ''' No page layout here, so a line is a paragraph: goes to the start of the Count-th next one.
        ''' </summary>
        Public Function MoveDown(Unit As WdUnits, Count As Integer) As Integer
            Dim from As Integer = Document.CountStartingBy(Document.Paragraphs, [End]) - 1
            Dim target As Integer = Math.Min(from + Count, Document.Paragraphs.Count - 1)
            Start = Document.Paragraphs(target).Start
            [End] = Start
            Return target - from
        End Function

        Public Function MoveRight(Optional Unit As WdUnits = WdUnits.wdCharacter, Optional Count As Integer = 1, Optional Extend As WdMovementType = WdMovementType.wdMove) As Integer
            Return Move(Unit, Count, Extend, 1)
        End Function

        Public Function MoveLeft(Optional Unit As WdUnits = WdUnits.wdCharacter, Optional Count As Integer = 1, Optional Extend As WdMovementType = WdMovementType.wdMove) As Integer
            Return Move(Unit, Count, Extend, -1)
        End Function

        ''' <summary>
        ''' With wdMove, a selection that is not collapsed first collapses to the side it moves
        ''' towards, and that counts as one unit; with wdExtend only its end moves. Returns the
        ''' units moved.
        ''' </summary>
        Private Function Move(unit As WdUnits, count As Integer, extend As WdMovementType, direction As Integer) As Integer
            If unit = WdUnits.wdCell Then Return MoveCell(count, direction)
            Dim moved As Integer = 0
            If extend = WdMovementType.wdMove AndAlso Start <> [End] Then
                If direction > 0 Then Start = [End] Else [End] = Start
                moved = 1
            End If
            Do While moved < count
                Dim position As Integer = StepFrom([End], unit, direction)
                If position = [End] Then Exit Do
                [End] = position
                If extend = WdMovementType.wdMove Then Start = position
                moved += 1
            Loop
            Return moved
        End Function

        ''' <summary>
        ''' Selects the whole text of the next or previous cell, without its paragraph mark: from a
        ''' selection inside a cell, the one after or before that cell.
        ''' </summary>
        Private Function MoveCell(count As Integer, direction As Integer) As Integer
            Dim cells As List(Of Cell) = Document.Cells
            For moved As Integer = 0 To count - 1
                ' The last cell that starts at or before the selection's start holds it, or lies before it.
                Dim index As Integer = Document.CountStartingBy(cells, Start)
                If direction < 0 Then index -= If(index > 0 AndAlso cells(index - 1).End > Start, 2, 1)
                If index < 0 OrElse index >= cells.Count Then Return moved
                Start = cells(index).Start
                [End] = cells(index).End - 1
            Next
            Return count
        End Function

        ''' <summary>
        ''' One character, or one word: a word runs to the start of the next, a run of non-blank
        ''' characters and the blanks after it; a paragraph mark is a word of its own.
        ''' </summary>
        Private Function StepFrom(position As Integer, unit As WdUnits, direction As Integer) As Integer
            Dim text As String = Document.Text
            If unit = WdUnits.wdCharacter Then Return Math.Min(Math.Max(position + direction, 0), text.Length)
            If direction > 0 Then
                If position < text.Length AndAlso text(position) = ControlChars.Cr Then Return position + 1
                Do While position < text.Length AndAlso text(position) <> " "c AndAlso text(position) <> ControlChars.Cr
                    position += 1
                Loop
                Do While position < text.Length AndAlso text(position) = " "c
                    position += 1
                Loop
            Else
                If position > 0 AndAlso text(position - 1) = ControlChars.Cr Then Return position - 1
                Do While position > 0 AndAlso text(position - 1) = " "c
                    position -= 1
                Loop
                Do While position > 0 AndAlso text(position - 1) <> " "c AndAlso text(position - 1) <> ControlChars.Cr
                    position -= 1
                Loop
            End If
            Return position
        End Function
    End Class

    ''' <summary>One per selection; keeps what was set.</summary>
    Public Class Find
        Private ReadOnly selection As Selection
        Public Text As String = ""
        Public ReadOnly Replacement As New Replacement
        Public Forward As Boolean = True
        Public Wrap As WdFindWrap
        Public Format As Boolean
        Public MatchCase, MatchWholeWord, MatchKashida, MatchDiacritics, MatchAlefHamza, MatchControl, MatchWildcards, MatchSoundsLike, MatchAllWordForms As Boolean
        Public ParagraphFormat As New ParagraphFormat

        Friend Sub New(selection As Selection)
            Me.selection = selection
        End Sub

        ''' <summary>Forgets the paragraph criteria.</summary>
        Public Sub ClearFormatting()
            ParagraphFormat = New ParagraphFormat
        End Sub

        ''' <summary>
        ''' With Format on and no Text: from the selection's end forward, the next stretch of
        ''' consecutive paragraphs that meet every criterion, from the later of the selection's end
        ''' and the stretch's start to the stretch's end, becomes the selection. None before the
        ''' end returns False. Otherwise the next occurrence of Text after the selection's end, with
        ''' wdFindContinue from the start when none is left before the end, becomes the selection.
        ''' </summary>
        Public Function Execute() As Boolean
            Dim document As Document = selection.Document
            If Format AndAlso Text = "" Then Return FindParagraphs(document.Paragraphs)
            Dim comparison As StringComparison = If(MatchCase, StringComparison.Ordinal, StringComparison.OrdinalIgnoreCase)
            Dim found As Integer = document.Text.IndexOf(Text, selection.End, comparison)
            If found < 0 AndAlso Wrap = WdFindWrap.wdFindContinue Then found = document.Text.IndexOf(Text, comparison)
            If found < 0 Then Return False
            selection.Start = found
            selection.End = found + Text.Length
            Return True
        End Function

        Private Function FindParagraphs(paragraphs As List(Of Paragraph)) As Boolean
            For first As Integer = Math.Max(Document.CountStartingBy(paragraphs, selection.End) - 1, 0) To paragraphs.Count - 1
                If paragraphs(first).End > selection.End AndAlso ParagraphFormat.Fits(paragraphs(first)) Then
                    Dim last As Integer = first
                    Do While last + 1 < paragraphs.Count AndAlso ParagraphFormat.Fits(paragraphs(last + 1))
                        last += 1
                    Loop
                    selection.Start = Math.Max(selection.End, paragraphs(first).Start)
                    selection.End = paragraphs(last).End
                    Return True
                End If
            Next
            Return False
        End Function
    End Class

    Public Class Replacement
        Public Text As String = ""
    End Class

    ''' <summary>The paragraph criteria of a Find; Nothing where none was set since ClearFormatting.</summary>
    Public Class ParagraphFormat
        Public SpaceBeforeAuto, SpaceAfterAuto As Boolean?
        Public OutlineLevel As WdOutlineLevel?

        Friend Function Fits(paragraph As Paragraph) As Boolean
            Return SpaceBeforeAuto.GetValueOrDefault(paragraph.SpaceBeforeAuto) = paragraph.SpaceBeforeAuto AndAlso
                SpaceAfterAuto.GetValueOrDefault(paragraph.SpaceAfterAuto) = paragraph.SpaceAfterAuto AndAlso
                OutlineLevel.GetValueOrDefault(paragraph.OutlineLevel) = paragraph.OutlineLevel
        End Function
    End Class
End Namespace
