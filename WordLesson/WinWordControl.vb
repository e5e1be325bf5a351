''' <summary>
''' Holds the Word document that a form works on. Word's window is not embedded: there is none here.
''' </summary>
Public Class WinWordControl
    Inherits System.Windows.Forms.UserControl

    Public wd As Word.Application
    Public document As Word.Document

    ''' <summary>
    ''' Starts Word the first time, then opens the file and keeps it in document. A file that can't
    ''' be opened throws.
    ''' </summary>
    Public Sub LoadDocument(ByVal fileName As String)
        If wd Is Nothing Then
            wd = CreateObject("Word.Application")
        End If
        document = wd.Documents.Open(fileName)
    End Sub
End Class
