' Stand-in for the DTM framework library: the translator, which reads dictionary files, and the
' style-guide colours.
Imports System.IO
Imports System.Text

Namespace JALDETO.GUI

    ''' <summary>
    ''' A control that the translator re-texts when the language changes.
    ''' </summary>
    Public Interface ITranslatable
        Sub SetLanguage(ByVal a_Translator As CTranslator)
    End Interface

    ''' <summary>
    ''' A dictionary is the UTF-8 file &lt;name&gt;.txt in the application folder. Its first line,
    ''' KEY&lt;TAB&gt;en&lt;TAB&gt;de, names the languages; every further line holds one key and its texts.
    ''' </summary>
    Public Class CTranslator

        Private ReadOnly m_Entries As New Dictionary(Of String, Dictionary(Of String, String))
        Private ReadOnly m_Controls As New List(Of ITranslatable)
        Private m_Language As String

        Public Sub AddDictionaryFile(ByVal a_Name As String)
            Dim lines As String() = File.ReadAllLines(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, a_Name & ".txt"), Encoding.UTF8)
            Dim languages As String() = lines(0).Split(ControlChars.Tab)
            For Each line As String In lines.Skip(1).Where(Function(l) l.Length > 0)
                Dim fields As String() = line.Split(ControlChars.Tab)
                Dim texts As New Dictionary(Of String, String)
                For i As Integer = 1 To Math.Min(fields.Length, languages.Length) - 1
                    texts(languages(i)) = fields(i)
                Next
                texts(String.Empty) = fields(Math.Min(1, fields.Length - 1))
                m_Entries(fields(0)) = texts
            Next
        End Sub

        ''' <summary>
        ''' The text in the language last set, else in the dictionary's first language, else the key.
        ''' </summary>
        Public Function GetEntry(ByVal a_Key As String) As String
            Dim texts As Dictionary(Of String, String) = Nothing
            If a_Key Is Nothing OrElse Not m_Entries.TryGetValue(a_Key, texts) Then Return a_Key
            Dim text As String = Nothing
            If m_Language IsNot Nothing AndAlso texts.TryGetValue(m_Language, text) Then Return text
            Return texts(String.Empty)
        End Function

        Public Sub RegisterCtrl(ByVal a_Ctrl As ITranslatable)
            m_Controls.Add(a_Ctrl)
        End Sub

        Public Sub RunTranslation(ByVal a_Language As String)
            m_Language = a_Language
            For Each ctrl As ITranslatable In m_Controls
                ctrl.SetLanguage(Me)
            Next
        End Sub

    End Class

    Public Class CStyleGuideColors
        Public Shared ReadOnly COLOR_BACK_ORIENTATION As Color = Color.FromArgb(214, 226, 238)
    End Class

End Namespace
