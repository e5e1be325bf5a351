' Stand-in for Microsoft Word, which is not on these machines and has no COM here: a plain
' document model with only the members this project calls. CreateObject("Word.Application")
' finds Word.Application by its full name. It reads documents saved as Web Page (HTML).
Imports System.Text
Imports System.Text.RegularExpressions
Imports HtmlAgilityPack

Namespace Word

    Public Class Application
        Public ReadOnly Documents As New Documents(Me)
        Public ActiveDocument As Document
        Public ReadOnly ActiveWindow As New Window

        Public ReadOnly Property Selection As Selection
            Get
                Return ActiveDocument.Selection
            End Get
        End Property
    End Class

    Public Class Documents
        Private ReadOnly application As Application

        Friend Sub New(application As Application)
            Me.application = application
        End Sub

        ''' <summary>
        ''' Reads the file as HTML, whatever its extension (Word opens HTML named .doc too), and
        ''' makes it the active document. A file that can't be read throws.
        ''' </summary>
        Public Function Open(FileName As String) As Document
            application.ActiveDocument = New Document(FileName)
            Return application.ActiveDocument
        End Function
    End Class

    Public Class Window
        Public ReadOnly View As New View
    End Class

    ''' <summary>The view type can be set; with no window here it changes nothing else.</summary>
    Public Class View
        Public Type As WdViewType
    End Class

    Public Class Range
        Public Start, [End] As Integer
    End Class

    ''' <summary>A td or th: its row in its table, counted from 1, and the table's row count.</summary>
    Friend Class Cell
        Inherits Range
        Friend Row, Rows As Integer
    End Class

    ''' <summary>A block element that holds no other, its text ending in a paragraph mark.</summary>
    Friend Class Paragraph
        Inherits Range
        Friend Node As HtmlNode
        Friend OutlineLevel As WdOutlineLevel
        Friend SpaceBeforeAuto, SpaceAfterAuto As Boolean
    End Class

    Public Class Document
        Private Shared ReadOnly blocks As String() = {"p", "div", "h1", "h2", "h3", "h4", "h5", "h6", "li", "td", "th"}
        Private ReadOnly html As New HtmlDocument
        Friend ReadOnly Text As String
        Friend ReadOnly Paragraphs As New List(Of Paragraph)
        ''' <summary>Each td/th in document order, over the paragraphs it holds.</summary>
        Friend ReadOnly Cells As New List(Of Cell)
        Public ReadOnly Bookmarks As New Bookmarks
        Public ReadOnly Selection As Selection

        Friend Sub New(fileName As String)
            html.Load(fileName)
            ' Word's web pages declare their code page (windows-1255 for Hebrew) in a meta tag.
            If html.DeclaredEncoding IsNot Nothing AndAlso html.DeclaredEncoding.CodePage <> html.StreamEncoding.CodePage Then
                html.Load(fileName, html.DeclaredEncoding)
            End If
            Dim body As HtmlNode = If(html.DocumentNode.SelectSingleNode("//body"), html.DocumentNode)
            Dim content As New StringBuilder
            Dim lastCell As HtmlNode = Nothing
            For Each node As HtmlNode In body.Descendants().Where(Function(n) blocks.Contains(n.Name) AndAlso Not n.Descendants().Any(Function(d) blocks.Contains(d.Name)))
                Dim style As String = node.GetAttributeValue("style", "").Replace(" ", "")
                Dim paragraph As New Paragraph With {
                    .Node = node,
                    .Start = content.Length,
                    .OutlineLevel = If(node.Name Like "h#", CType(CInt(node.Name.Substring(1)), WdOutlineLevel), WdOutlineLevel.wdOutlineLevelBodyText),
                    .SpaceBeforeAuto = style.Contains("mso-margin-top-alt:auto"),
                    .SpaceAfterAuto = style.Contains("mso-margin-bottom-alt:auto")}
                content.Append(Regex.Replace(HtmlEntity.DeEntitize(node.InnerText), "\s+", " ").Trim()).Append(ControlChars.Cr)
                paragraph.End = content.Length
                Paragraphs.Add(paragraph)

                Dim cell As HtmlNode = node.AncestorsAndSelf().FirstOrDefault(Function(n) n.Name = "td" OrElse n.Name = "th")
                If cell Is Nothing Then
                ElseIf cell Is lastCell Then
                    Cells(Cells.Count - 1).End = paragraph.End
                Else
                    Dim rows As List(Of HtmlNode) = cell.Ancestors("table").First().Descendants("tr").ToList()
                    Cells.Add(New Cell With {.Start = paragraph.Start, .End = paragraph.End, .Row = rows.IndexOf(cell.ParentNode) + 1, .Rows = rows.Count})
                    lastCell = cell
                End If
            Next
            Text = content.ToString()
            Selection = New Selection(Me)
        End Sub

        ''' <summary>How many of the ranges, in text order, start at or before the position.</summary>
        Friend Shared Function CountStartingBy(Of T As Range)(ranges As List(Of T), position As Integer) As Integer
            Dim low As Integer = 0
            Dim high As Integer = ranges.Count
            Do While low < high
                Dim middle As Integer = (low + high) \ 2
                If ranges(middle).Start <= position Then low = middle + 1 Else high = middle
            Loop
            Return low
        End Function

        ''' <summary>
        ''' Writes the document back as HTML, each bookmark an empty &lt;a name="…"&gt; at the start
        ''' of the paragraph that holds its start.
        ''' </summary>
        Public Sub SaveAs(FileName As String)
            Dim anchors As New List(Of HtmlNode)
            For Each bookmark As KeyValuePair(Of String, Range) In Bookmarks.Items
                Dim anchor As HtmlNode = html.CreateElement("a")
                anchor.SetAttributeValue("name", bookmark.Key)
                Paragraphs(CountStartingBy(Paragraphs, bookmark.Value.Start) - 1).Node.PrependChild(anchor)
                anchors.Add(anchor)
            Next
            html.Save(FileName)
            anchors.ForEach(Sub(anchor) anchor.Remove())
        End Sub

        ''' <summary>Nothing stays open: Open read the file whole.</summary>
        Public Sub Close()
        End Sub
    End Class

    Public Class Bookmarks
        Friend ReadOnly Items As New Dictionary(Of String, Range)

        ''' <summary>A name added again moves to the new range.</summary>
        Public Sub Add(Name As String, Range As Range)
            Items(Name) = Range
        End Sub
    End Class

    Public Enum WdUnits
        wdCharacter = 1
        wdWord = 2
        wdLine = 5
        wdStory = 6
        wdCell = 12
    End Enum

    Public Enum WdMovementType
        wdMove = 0
        wdExtend = 1
    End Enum

    Public Enum WdFindWrap
        wdFindStop = 0
        wdFindContinue = 1
        wdFindAsk = 2
    End Enum

    Public Enum WdOutlineLevel
        wdOutlineLevel1 = 1
        wdOutlineLevel2 = 2
        wdOutlineLevel3 = 3
        wdOutlineLevel4 = 4
        wdOutlineLevel5 = 5
        wdOutlineLevel6 = 6
        wdOutlineLevel7 = 7
        wdOutlineLevel8 = 8
        wdOutlineLevel9 = 9
        wdOutlineLevelBodyText = 10
    End Enum

    Public Enum WdInformation
        wdEndOfRangeRowNumber = 14
        wdMaximumNumberOfRows = 15
    End Enum

    Public Enum WdViewType
        wdWebView = 6
    End Enum
End Namespace
