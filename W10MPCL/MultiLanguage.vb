Imports System.Globalization

''' <summary>
''' Texts of the user interface by language id: Chinese is written in the forms, every other UI
''' language reads the English table Lang_en.txt.
''' </summary>
Public Module MultiLanguage

    Public Enum LanguageType
        zh
        en
    End Enum

    Private englishTexts As Dictionary(Of Integer, String)

    Public ReadOnly Property CurrentLanguage As String
        Get
            Return If(CultureInfo.CurrentUICulture.TwoLetterISOLanguageName = "zh", LanguageType.zh, LanguageType.en).ToString
        End Get
    End Property

    Public Sub ComponentUpdateLangText(component As Object, id As Integer)
        component.Text = GetLangText(id, component.Text)
    End Sub

    Public Sub StringUpdateLangText(ByRef text As String, id As Integer)
        text = GetLangText(id, text)
    End Sub

    Private Function GetLangText(id As Integer, defaultText As String) As String
        If englishTexts Is Nothing Then
            englishTexts = New Dictionary(Of Integer, String)
            Using reader As New IO.StreamReader(GetType(LanguageType).Assembly.GetManifestResourceStream("Lang_en.txt"))
                Do While Not reader.EndOfStream
                    Dim line = reader.ReadLine().Split({"="c}, 2)
                    englishTexts(CInt(line(0))) = line(1).Replace("\n", vbCrLf)
                Loop
            End Using
        End If
        Dim text As String = Nothing
        Return If(englishTexts.TryGetValue(id, text), text, defaultText)
    End Function

End Module
