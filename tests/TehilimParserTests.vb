Imports System.IO
Imports System.Reflection
Imports System.Threading
Imports System.Windows.Forms
Imports Xunit

Public Class TehilimParserTests
    ''' <summary>
    ''' Shows Form1 from a folder three below the given one, answers each message box with OK as a
    ''' person would, and returns what they said (Mono paints a message box's msgbox_text). Each run
    ''' has a thread of its own, as each start of the program has: Application.Exit leaves its
    ''' thread's message queue quitting. A walk that doesn't end in a minute fails.
    ''' </summary>
    Private Shared Function ShowAnswering(folder As String) As List(Of String)
        Environment.CurrentDirectory = Directory.CreateDirectory(Path.Combine(folder, "bin/Debug/net48")).FullName
        Dim messages As New List(Of String)
        Dim closed As Boolean = False
        Dim ui As New Thread(New ThreadStart(
            Sub()
                Using timer As New System.Windows.Forms.Timer With {.Interval = 100}, form As New WindowsApplication1.Form1()
                    AddHandler timer.Tick,
                        Sub()
                            For Each box As Form In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.GetType().Name = "MessageBoxForm").ToList()
                                messages.Add(box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box))
                                box.Controls.OfType(Of Button)().Single().PerformClick()
                            Next
                        End Sub
                    timer.Start()
                    form.Show()
                    closed = Not form.Visible
                End Using
            End Sub))
        ui.SetApartmentState(ApartmentState.STA)
        ui.IsBackground = True
        ui.Start()
        Assert.True(ui.Join(TimeSpan.FromSeconds(60)) AndAlso closed)
        Return messages
    End Function

    Private Shared Function Row(ParamArray cells As String()) As String
        Return "<tr>" & String.Concat(cells.Select(Function(cell) "<td><p>" & cell & "</p></td>")) & "</tr>"
    End Function

    <Theory>
    <InlineData("x")>
    <InlineData("")>
    Public Sub Shown_WalksThePsalmsTableToTheEndMarkOrLastRow(endCell As String)
        Dim folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Dim marks As String() = Enumerable.Range(0, 18).Select(Function(i) If(i Mod 3 = 0, "(", "")).ToArray()
        Directory.CreateDirectory(Path.Combine(folder, "Tehilim"))
        File.WriteAllText(Path.Combine(folder, "Tehilim/תהילים.doc"), "<html><head><meta charset=""utf-8""></head><body><p>תהילים</p><table>" &
            "<tr>" & String.Concat(Enumerable.Repeat("<th>כותרת</th>", 22)) & "</tr>" &
            Row({"א", "א", "אשרי האיש"}.Concat(marks).Concat({"("}).ToArray()) &
            Row({"א", "ב", "כי אם בתורת"}.Concat(marks).Concat({""}).ToArray()) &
            Row({"ב", "א", "למה רגשו"}.Concat(marks).Concat({endCell}).ToArray()) & "</table><table>" & Row("סוף") & "</table></body></html>")
        Assert.Equal({"הפעולה הושלמה"}, ShowAnswering(folder))
    End Sub

    <Fact>
    Public Sub Shown_WithoutDocument_SaysLoadingFailed()
        Assert.Equal({"טעינת הקובץ נכשלה"}, ShowAnswering(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())))
    End Sub
End Class
