' Stand-in for ScintillaNET's Scintilla editor: a scrolling text view that colours SQL with the styles and keyword sets it is given.
Imports System.Drawing
Imports System.Windows.Forms

Namespace ScintillaNET
    Public Enum Lexer
        Sql = 7
    End Enum

    Public Class Style
        Public Const [Default] As Integer = 32
        ' Scintilla's SCE_SQL_* style numbers.
        Public Class Sql
            Public Const [Default] = 0, Comment = 1, CommentLine = 2, Number = 4, Word = 5, [String] = 6, Character = 7,
                [Operator] = 10, Identifier = 11, CommentLineDoc = 15, Word2 = 16
        End Class
        Public Property Font As String = "Courier New"
        Public Property Size As Integer = 10
        Public Property ForeColor As Color = Color.Black
    End Class

    ' Drawn by hand: Mono's RichTextBox takes seconds per 100 KB and drops the colour of one-character RTF runs.
    Public Class Scintilla
        Inherits ScrollableControl

        ''' <summary>
        ''' Unlike the real editor control, this one has no caret, selection, undo or key input, so
        ''' its text changes only through Text, AppendText and ClearAll, and it only displays what
        ''' it is given.
        ''' </summary>
        Private ReadOnly _styles(255) As Style
        Private ReadOnly _keywords(8) As HashSet(Of String)
        Private ReadOnly _text As New System.Text.StringBuilder
        Private _lines As List(Of List(Of KeyValuePair(Of Integer, String)))
        Private ReadOnly _fonts As New Dictionary(Of String, Font)

        Public Sub New()
            SetStyle(ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw Or ControlStyles.Selectable, True)
            BackColor = Color.White
            AutoScroll = True
            For i = 0 To 255 : _styles(i) = New Style : Next
            For i = 0 To 8 : _keywords(i) = New HashSet(Of String) : Next
        End Sub

        Public Property Lexer As Lexer

        Public ReadOnly Property Styles As Style()
            Get
                Return _styles
            End Get
        End Property

        Public Sub StyleResetDefault()
            _styles(Style.Default) = New Style
            Changed()
        End Sub

        Public Sub StyleClearAll()
            Dim d = _styles(Style.Default)
            For i = 0 To 255
                _styles(i) = New Style With {.Font = d.Font, .Size = d.Size, .ForeColor = d.ForeColor}
            Next
            Changed()
        End Sub

        ' Set 0 gives Word, set 1 Word2 (the SQL lexer's other sets only apply inside doc comments and SQL*Plus lines).
        Public Sub SetKeywords(keywordSet As Integer, keywords As String)
            ' Keyword lists are lowercased here, so uppercase lists also match; the real SQL lexer
            ' lowers each word of the document but compares it with the list as given, so lists
            ' passed to it must already be lowercase.
            _keywords(keywordSet) = New HashSet(Of String)(keywords.ToLowerInvariant().Split({" "c, ControlChars.Tab, ControlChars.Lf, ControlChars.Cr}, StringSplitOptions.RemoveEmptyEntries))
            Changed()
        End Sub

        Public Sub ClearAll()
            _text.Clear()
            Changed()
        End Sub

        Public Sub AppendText(text As String)
            _text.Append(text)
            Changed()
        End Sub

        Public Overrides Property Text As String
            Get
                Return _text.ToString()
            End Get
            Set(value As String)
                _text.Clear().Append(value)
                Changed()
            End Set
        End Property

        ' Lexing waits for the next paint, so a burst of appends costs one pass.
        Private Sub Changed()
            _lines = Nothing
            Invalidate()
        End Sub

        Private Function FontOf(st As Style) As Font
            Dim key = st.Font & "/" & st.Size
            If Not _fonts.ContainsKey(key) Then _fonts(key) = New Font(st.Font, st.Size)
            Return _fonts(key)
        End Function

        ' Splits the text into lines of (style, text) runs the way Scintilla's SQL lexer styles them.
        Private Function Lex(s As String) As List(Of List(Of KeyValuePair(Of Integer, String)))
            Dim lines As New List(Of List(Of KeyValuePair(Of Integer, String))) From {New List(Of KeyValuePair(Of Integer, String))}, i = 0
            While i < s.Length
                Dim c = s(i), j = i + 1, st = Style.Sql.Default
                If Lexer <> Lexer.Sql Then
                    j = s.Length
                ElseIf c = "-"c AndAlso j < s.Length AndAlso s(j) = "-"c Then
                    st = Style.Sql.CommentLine : j = s.IndexOf(ControlChars.Lf, i) : If j < 0 Then j = s.Length
                ElseIf c = "/"c AndAlso j < s.Length AndAlso s(j) = "*"c Then
                    st = Style.Sql.Comment : j = s.IndexOf("*/", i + 2, StringComparison.Ordinal) : j = If(j < 0, s.Length, j + 2)
                ElseIf c = "'"c OrElse c = """"c Then
                    st = If(c = "'"c, Style.Sql.Character, Style.Sql.String)
                    While j < s.Length
                        j += 1
                        If s(j - 1) = c Then If j < s.Length AndAlso s(j) = c Then j += 1 Else Exit While
                    End While
                ElseIf Char.IsDigit(c) Then
                    st = Style.Sql.Number : While j < s.Length AndAlso (Char.IsLetterOrDigit(s(j)) OrElse s(j) = "."c) : j += 1 : End While
                ElseIf Char.IsLetter(c) OrElse c = "_"c Then
                    While j < s.Length AndAlso (Char.IsLetterOrDigit(s(j)) OrElse "_$#".IndexOf(s(j)) >= 0) : j += 1 : End While
                    Dim w = s.Substring(i, j - i).ToLowerInvariant()
                    st = If(_keywords(0).Contains(w), Style.Sql.Word, If(_keywords(1).Contains(w), Style.Sql.Word2, Style.Sql.Identifier))
                ElseIf "+-*/%=<>!^&|~(),;.:[]{}?@".IndexOf(c) >= 0 Then
                    st = Style.Sql.Operator
                End If
                Dim parts = s.Substring(i, j - i).Replace(vbCr, "").Replace(vbTab, "    ").Split(ControlChars.Lf)
                For p = 0 To parts.Length - 1
                    If p > 0 Then lines.Add(New List(Of KeyValuePair(Of Integer, String)))
                    If parts(p) <> "" Then lines(lines.Count - 1).Add(New KeyValuePair(Of Integer, String)(st, parts(p)))
                Next
                i = j
            End While
            Return lines
        End Function

        ' Columns are laid out in the default style's character width (SQL fonts are monospaced).
        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            Dim font = FontOf(_styles(Style.Default)), flags = TextFormatFlags.NoPadding Or TextFormatFlags.NoPrefix
            Dim lineHeight = font.Height, charWidth = TextRenderer.MeasureText(e.Graphics, New String("M"c, 20), font, Size.Empty, flags).Width / 20
            If _lines Is Nothing Then
                _lines = Lex(_text.ToString())
                Dim widest = _lines.Select(Function(l) l.Sum(Function(r) r.Value.Length)).DefaultIfEmpty(0).Max()
                AutoScrollMinSize = New Size(CInt(widest * charWidth) + 8, _lines.Count * lineHeight + 4)
            End If
            Dim first = Math.Max(0, (-AutoScrollPosition.Y) \ lineHeight)
            For n = first To Math.Min(_lines.Count - 1, first + ClientSize.Height \ lineHeight + 1)
                Dim column = 0
                For Each run In _lines(n)
                    Dim at As New Point(AutoScrollPosition.X + 4 + CInt(column * charWidth), AutoScrollPosition.Y + 2 + n * lineHeight)
                    TextRenderer.DrawText(e.Graphics, run.Value, FontOf(_styles(run.Key)), at, _styles(run.Key).ForeColor, flags)
                    column += run.Value.Length
                Next
            Next
        End Sub
    End Class
End Namespace
