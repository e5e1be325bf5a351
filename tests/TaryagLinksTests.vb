Imports System.IO
Imports Xunit

Public Class TaryagLinksTests
    ''' <summary>The code page of Word's Hebrew web pages.</summary>
    Private Shared ReadOnly hebrew As Text.Encoding = Text.Encoding.GetEncoding(1255)

    ''' <summary>A Hebrew numeral as the document writes it: 15 and 16 as טו and טז.</summary>
    Private Shared Function Numeral(n As Integer) As String
        Dim text As String = If(n >= 400, "ת", "") & {"", "ק", "ר", "ש"}((n Mod 400) \ 100)
        Dim tens As Integer = (n Mod 100) \ 10
        Dim units As Integer = n Mod 10
        If tens = 1 AndAlso (units = 5 OrElse units = 6) Then Return text & "ט" & "וז"(units - 5)
        Return text & " יכלמנסעפצ"(tens).ToString().Trim() & " אבגדהוזחט"(units).ToString().Trim()
    End Function

    ''' <summary>
    ''' Runs the form in a new folder on a TM.htm in Word's Hebrew code page: a title, then body
    ''' paragraphs between headings, one beginning with חטא, then the numerals 1 to 613 but the one
    ''' left out, then the repeated one. Returns the folder.
    ''' </summary>
    Private Shared Function Run(leftOut As Integer, repeated As Integer) As String
        Dim folder As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName
        Dim numbers As IEnumerable(Of Integer) = Enumerable.Range(1, 613).Where(Function(n) n <> leftOut).Concat(Enumerable.Repeat(repeated, If(repeated > 0, 1, 0)))
        File.WriteAllText(Path.Combine(folder, "TM.htm"), "<html><head><meta http-equiv=""Content-Type"" content=""text/html; charset=windows-1255""></head><body><h1>תרי""ג מצוות</h1><p>חטא  ותשובה</p>" &
            String.Concat(numbers.Select(Function(n) "<h2>מצוה</h2><p>" & Numeral(n) & " מצות עשה</p>")) & "</body></html>", hebrew)
        Environment.CurrentDirectory = folder
        Using form As New Taryag_links.Taryag_links()
            form.Show()
        End Using
        Return folder
    End Function

    <Fact>
    Public Sub Shown_BookmarksEachNumeralAndSavesTM2()
        Dim saved As String = File.ReadAllText(Path.Combine(Run(0, 0), "TM2.htm"), hebrew)
        For n As Integer = 1 To 613
            Assert.Contains("<a name=""Tryg_" & n & """></a>", saved)
            Assert.Contains("<a name=""" & Numeral(n) & """></a>", saved)
        Next
        Assert.Contains("<p><a name=""תריג""></a><a name=""Tryg_613""></a>תריג מצות עשה</p>", saved)
    End Sub

    <Theory>
    <InlineData(301, 0)>
    <InlineData(0, 15)>
    Public Sub Shown_WithNumeralLeftOutOrRepeated_ThrowsAndSavesNothing(leftOut As Integer, repeated As Integer)
        Assert.ThrowsAny(Of Exception)(Sub() Run(leftOut, repeated))
        Assert.False(File.Exists(Path.Combine(Environment.CurrentDirectory, "TM2.htm")))
    End Sub
End Class
