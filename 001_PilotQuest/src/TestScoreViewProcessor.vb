''' <summary>
''' Lays out test-score view elements on a panel with a moving cursor, filling it from top to
''' bottom. The "T1" constructor fixes a Tahoma 9 font, 16-pixel lines and the panel width. Each
''' ComputeControlSize or SetViewProcessor call sizes an element at the cursor and then moves the
''' cursor. It moves either down to a new row or right along the same row for row pieces such as an
''' index cell, a score graph or grade cells. Text heights come from character counts at 40 per
''' line, or from a CustomBox given the available width. The panel height and the ScrollBar flag
''' grow whenever the cursor reaches the bottom.
''' </summary>
Public Class TestScoreViewProcessor
    Private _PanelSize As Size
    Private _ScrollBar As Boolean
    Private _ToolbarSize As Size
    Private _ScrollBarSize As Size
    Public _Text As String
    Private _NrLines As Integer
    Private _TextWidth As Integer

    Private _CurrentControlLocation As Point
    Private _CurrentControlSize As Size

    Private _Font As Font
    Public Property TFont() As Font
        Get
            Return _Font
        End Get
        Set(ByVal Value As Font)
            _Font = Value
        End Set
    End Property

    Private _CharsNoPerLine As Integer
    Private _LineHeight As Integer
    Private _YIndent As Integer
    Private _XIndent As Integer
    Private _XAnswerIndent As Integer

    Public WriteOnly Property TToolbarSize() As Size
        Set(ByVal Value As Size)
            _ToolbarSize = Value
        End Set
    End Property


    Public ReadOnly Property TPanelSize() As Size
        Get
            Return _PanelSize
        End Get
    End Property

    Public ReadOnly Property ScrollBar() As Boolean
        Get
            Return _ScrollBar
        End Get
    End Property

    Public ReadOnly Property TScrollBarSize() As Size
        Get
            _ScrollBarSize.Height = _PanelSize.Height
            Return _ScrollBarSize
        End Get

    End Property

    ''' <summary>
    ''' Unlike the other layout values, this has a setter, so the cursor can be placed directly as
    ''' well as moved by the sizing calls.
    ''' </summary>
    Public Property TCurrentControlLocation() As Point
        Get
            Return _CurrentControlLocation
        End Get
        Set(ByVal Value As Point)
            _CurrentControlLocation = Value
        End Set

    End Property


    Public Sub New(ByVal Template As String, ByVal ClientRect As Rectangle)
        MyBase.New()
        Select Case Template
            Case "T1"
                _Font = New Font("Tahoma", 9, FontStyle.Regular)

                _CharsNoPerLine = 40
                _LineHeight = 16
                _ScrollBarSize.Width = 10

                ' Example: a client width of 300 gives a 290-wide panel, with the 10 scrollbar
                ' pixels kept outside it.
                _PanelSize.Width = ClientRect.Width - _ScrollBarSize.Width
                _PanelSize.Height = ClientRect.Height - _ToolbarSize.Height

                _XIndent = 2
                ' The cursor starts at (2, 3); later rows return to X 2 or to the answer indent
                ' 10.
                _YIndent = 3

                _XAnswerIndent = 10
                _CurrentControlLocation.X = _XIndent
                _CurrentControlLocation.Y = _YIndent
                _ScrollBar = False

        End Select


    End Sub

    ''' <summary>
    ''' Moves the cursor past an existing control by the control's actual Height, only for "Chart".
    ''' Other names move nothing but still run the panel-growth check. The function returns no
    ''' value.
    ''' </summary>
    Public Function SetViewProcessor(ByVal objControl As Windows.Forms.Control, ByVal ViewElement As String)
        Select Case ViewElement
            Case "Chart"
                Dim chartSize As Size
                chartSize.Width = _PanelSize.Width - _CurrentControlLocation.X
                chartSize.Height = objControl.Height
                _CurrentControlLocation.X = _XIndent
                _CurrentControlLocation.Y += chartSize.Height
        End Select

        If _CurrentControlLocation.Y >= _PanelSize.Height Then
            _PanelSize.Height = _CurrentControlLocation.Y
            _ScrollBar = True
        End If
    End Function


    ''' <summary>
    ''' Sizes an element from CharsNumber at the cursor and then moves the cursor. Text rows use
    ''' ceiling(CharsNumber / 40) lines of 16 pixels. Example: 85 characters give 3 lines, which is
    ''' 48 pixels. Zero characters give height 0.
    ''' </summary>
    Public Function ComputeControlSize(ByVal CharsNumber As Integer, ByVal ViewElement As String) As Size

        Select Case ViewElement
            Case "Category"
                Dim CategorySize As Size
                CategorySize.Width = _PanelSize.Width - _CurrentControlLocation.X
                CategorySize.Height = CInt(Math.Ceiling(CharsNumber / _CharsNoPerLine)) * _LineHeight
                _CurrentControlLocation.X = _XIndent
                _CurrentControlLocation.Y += CategorySize.Height
                ComputeControlSize = CategorySize
            Case "Overview"
                Dim OverviewSize As Size
                OverviewSize.Width = _PanelSize.Width - _CurrentControlLocation.X
                OverviewSize.Height = CInt(Math.Ceiling(CharsNumber / _CharsNoPerLine)) * _LineHeight
                _CurrentControlLocation.X = _XIndent
                _CurrentControlLocation.Y += OverviewSize.Height
                ComputeControlSize = OverviewSize
            Case "Date"
                Dim DateSize As Size
                DateSize.Width = _PanelSize.Width - _CurrentControlLocation.X
                DateSize.Height = CInt(Math.Ceiling(CharsNumber / _CharsNoPerLine)) * _LineHeight
                _CurrentControlLocation.X = _XIndent
                _CurrentControlLocation.Y += DateSize.Height
                ComputeControlSize = DateSize
            ' A fixed 70-wide cell. X moves to 72 and Y stays the same, so the next element shares
            ' this row.
            Case "Overall"
                Dim OverviewSize As Size
                OverviewSize.Width = 70
                OverviewSize.Height = CInt(Math.Ceiling(CharsNumber / _CharsNoPerLine)) * _LineHeight
                _CurrentControlLocation.X = _XIndent + OverviewSize.Width
                _CurrentControlLocation.Y = _CurrentControlLocation.Y
                ComputeControlSize = OverviewSize
            Case "Score"
                Dim ScoreSize As Size
                ScoreSize.Width = _PanelSize.Width - _CurrentControlLocation.X
                ScoreSize.Height = CInt(Math.Ceiling(CharsNumber / _CharsNoPerLine)) * _LineHeight
                _CurrentControlLocation.X = _XIndent
                ' Score rows move down 3 pixels more than their text height.
                _CurrentControlLocation.Y += ScoreSize.Height + 3
                ComputeControlSize = ScoreSize
            Case "OverallScoreGraph"
                Dim ScoreGraphSize As Size
                ' An 8-pixel-high bar that fills the remaining width minus 40. After the 2-pixel
                ' gap, 38 pixels remain, enough for a 36-wide percentage cell. Example: X at 72 on
                ' a 290 panel gives width 178, and X becomes 252.
                ScoreGraphSize.Width = _PanelSize.Width - _CurrentControlLocation.X - 40
                ScoreGraphSize.Height = 8
                _CurrentControlLocation.X += ScoreGraphSize.Width + 2
                ' Moves the cursor up 3 pixels, the same amount "Score" adds below itself.
                _CurrentControlLocation.Y -= 3
                ComputeControlSize = ScoreGraphSize
            Case "ScoreGraphPercentage"
                Dim ScoreGraphPercentageSize As Size
                ScoreGraphPercentageSize.Width = 36
                ScoreGraphPercentageSize.Height = _LineHeight
                ' The percentage cell ends the row: X goes back to the indent and Y moves down one
                ' 16-pixel line.
                _CurrentControlLocation.X = _XIndent
                _CurrentControlLocation.Y += ScoreGraphPercentageSize.Height
                ComputeControlSize = ScoreGraphPercentageSize
            Case "Spacer"
                _CurrentControlLocation.X = _XIndent
                ' CharsNumber is used here as a pixel gap, and the returned Size is empty.
                _CurrentControlLocation.Y += CharsNumber
            Case "CatIndex"
                Dim CatIndexSize As Size
                CatIndexSize.Width = 20
                CatIndexSize.Height = _LineHeight
                ' A 20-wide index cell. X is set to 22 whatever it was before, and Y stays on the
                ' row.
                _CurrentControlLocation.X = _XIndent + CatIndexSize.Width
                _CurrentControlLocation.Y = _CurrentControlLocation.Y
                ComputeControlSize = CatIndexSize
            Case "CategoryScoreGraph"
                Dim ScoreGraphSize As Size
                ' Same width rule as the overall graph, but Y is left unchanged.
                ScoreGraphSize.Width = _PanelSize.Width - _CurrentControlLocation.X - 40
                ScoreGraphSize.Height = 8
                _CurrentControlLocation.X += ScoreGraphSize.Width + 2
                _CurrentControlLocation.Y = _CurrentControlLocation.Y
                ComputeControlSize = ScoreGraphSize
            Case "CatQGrade1"
                Dim CatQGradeSize As Size
                CatQGradeSize.Width = 20
                CatQGradeSize.Height = _LineHeight
                ' Grade cells move X by their width plus 1: 21 for the first kind, 6 for the
                ' second.
                _CurrentControlLocation.X += CatQGradeSize.Width + 1
                _CurrentControlLocation.Y = _CurrentControlLocation.Y
                ComputeControlSize = CatQGradeSize
            Case "CatQGrade2"
                Dim CatQGradeSize As Size
                CatQGradeSize.Width = 5
                CatQGradeSize.Height = _LineHeight
                _CurrentControlLocation.X += CatQGradeSize.Width + 1
                _CurrentControlLocation.Y = _CurrentControlLocation.Y
                ComputeControlSize = CatQGradeSize
            Case "CatScoreGraphPercentage"
                Dim CatScoreGraphPercentageSize As Size
                CatScoreGraphPercentageSize.Width = 36
                CatScoreGraphPercentageSize.Height = _LineHeight
                _CurrentControlLocation.X = _XIndent
                _CurrentControlLocation.Y += CatScoreGraphPercentageSize.Height
                ComputeControlSize = CatScoreGraphPercentageSize
            Case "Text"
                Dim TextSize As Size
                TextSize.Width = _PanelSize.Width - _CurrentControlLocation.X
                ' Answer text wraps at 37 characters (40 minus 3). Example: 85 characters give 3
                ' lines, 48 pixels. The cursor then goes to the answer indent 10 on the next row.
                TextSize.Height = CInt(Math.Ceiling(CharsNumber / (_CharsNoPerLine - 3))) * _LineHeight
                _CurrentControlLocation.X = _XAnswerIndent
                _CurrentControlLocation.Y = _CurrentControlLocation.Y + TextSize.Height
                ComputeControlSize = TextSize
            Case "Text"
                Dim TextSize As Size
                TextSize.Width = _PanelSize.Width - _CurrentControlLocation.X
                TextSize.Height = CInt(Math.Ceiling(CharsNumber / (_CharsNoPerLine - 3))) * _LineHeight
                _CurrentControlLocation.X = _XAnswerIndent
                _CurrentControlLocation.Y = _CurrentControlLocation.Y + TextSize.Height
                ComputeControlSize = TextSize
        End Select

        ' The panel height is stretched to the cursor Y for every ViewElement, unknown ones
        ' included, and ScrollBar turns on.
        If _CurrentControlLocation.Y >= _PanelSize.Height Then
            _PanelSize.Height = _CurrentControlLocation.Y
            _ScrollBar = True
        End If
    End Function
    ''' <summary>
    ''' Uses the CustomBox for the height. Its TextWidth is assigned the available width before
    ''' TextHeight is read. Names not listed return an empty Size and leave the cursor where it is.
    ''' </summary>
    Public Function ComputeControlSize(ByVal objCustomBox As CustomBox, ByVal ViewElement As String) As Size

        Select Case ViewElement
            Case "Category"
                Dim CategorySize As Size
                CategorySize.Width = _PanelSize.Width - _CurrentControlLocation.X
                objCustomBox.TextWidth = CategorySize.Width
                CategorySize.Height = objCustomBox.TextHeight
                _CurrentControlLocation.X = _XIndent
                _CurrentControlLocation.Y += CategorySize.Height
                ComputeControlSize = CategorySize
            Case "Overview"
                Dim OverviewSize As Size
                OverviewSize.Width = _PanelSize.Width - _CurrentControlLocation.X
                objCustomBox.TextWidth = OverviewSize.Width
                OverviewSize.Height = objCustomBox.TextHeight
                _CurrentControlLocation.X = _XIndent
                _CurrentControlLocation.Y += OverviewSize.Height
                ComputeControlSize = OverviewSize
            Case "Text"
                Dim TextSize As Size
                TextSize.Width = _PanelSize.Width - _CurrentControlLocation.X
                objCustomBox.TextWidth = TextSize.Width
                TextSize.Height = objCustomBox.TextHeight
                _CurrentControlLocation.X = _XAnswerIndent
                _CurrentControlLocation.Y = _CurrentControlLocation.Y + TextSize.Height
                ComputeControlSize = TextSize
            Case "AdditionalImage"
                Dim TextSize As Size
                TextSize.Width = _PanelSize.Width - _CurrentControlLocation.X
                objCustomBox.TextWidth = TextSize.Width
                TextSize.Height = objCustomBox.TextHeight
                _CurrentControlLocation.X = _XAnswerIndent
                ' The cursor always moves down at least 16 pixels, one line, even when the box
                ' reports less. The returned Size still carries the box's own height. Example: a
                ' box height of 10 returns 10 but moves the cursor 16.
                If TextSize.Height > 16 Then
                    _CurrentControlLocation.Y = _CurrentControlLocation.Y + TextSize.Height
                Else
                    _CurrentControlLocation.Y = _CurrentControlLocation.Y + 16
                End If
                ComputeControlSize = TextSize

        End Select

        If _CurrentControlLocation.Y >= _PanelSize.Height Then
            _PanelSize.Height = _CurrentControlLocation.Y
            _ScrollBar = True
        End If
    End Function
    ''' <summary>
    ''' Returns X to the answer indent without changing Y.
    ''' </summary>
    Public Sub LineFeed()
        _CurrentControlLocation.X = _XAnswerIndent
    End Sub

    ''' <summary>
    ''' Counts wrapped lines the same way as the measuring routine used for reviews, with one
    ''' difference: lines split on a single LF character. The result is the line count times the
    ''' height of "X" in font f, and empty text gives 0.
    ''' </summary>
    Public Function GetHeightText(ByVal g As Graphics, ByVal text As String, ByVal f As Font, ByVal desWidth As Integer) As Integer
        'desWidth la width quy định chữ xuống hàng
        Dim strTABBuffer As String = "       "
        'thay thế dấu tab bằng 7 ký tự trắng
        text = text.Replace(vbTab, strTABBuffer)
        'index: vi trí ký tự đang duyệt , sLineText: chuỗi text gồm ký tự đang duyệt và các ký tự liền trước nó
        Dim index As Integer = 1, sLineText As String, sText As String = text
        'nBreakCharIdx: vị trí ký tự trắng; nTextWidth: width của text
        'nEnterCharIdx: vị trí ký tự enter; nCountLine: số dòng, nTextHeight: chiều cao của cụm text sau khi xuống dòng
        Dim nBreakCharIdx As Integer = 0, nTextWidth As Integer, nEnterCharIdx As Integer = 0, nCountLine As Integer = 0, nTextHeight As Integer

        nCountLine = 0
        'chiều dài text
        Dim t As SizeF
        t = g.MeasureString(text, f)
        _TextWidth = CInt(t.Width + 3)
        'nếu text length lớn hơn width cho phép
        If t.Width > desWidth Then
            ' Prefixes are measured for word wrap only when the whole text is wider than desWidth.
            While sText.Length > 0
                ' When the prefix length passes the remaining text, what is left counts as one
                ' final line.
                If index > sText.Length Then
                    nCountLine += 1
                    Exit While
                End If
                'lấy 1 chuỗi có độ dài là biến index trong text
                sLineText = sText.Substring(0, index)
                'chỉ số xuống dòng trong chuỗi trên
                nEnterCharIdx = sLineText.LastIndexOf(ControlChars.Lf)
                'nếu chuỗi có xuống dòng
                If (nEnterCharIdx >= 0) Then
                    nCountLine += 1
                    ' Drops through the LF, which is one character. For a CR LF pair, the CR stays
                    ' with the line just counted.
                    sText = sText.Substring(nEnterCharIdx + 1, sText.Length - (nEnterCharIdx + 1))
                    index = 0
                    'nếu chuỗi không có xuống dòng (từ trước đó)
                Else
                    'width của chuỗi trên
                    nTextWidth = CInt(g.MeasureString(sLineText, f).Width)
                    'nếu width lớn hơn width cho phép
                    If (nTextWidth > desWidth) Then
                        'vị trí của kí tự trắng cuối cùng trong chuỗi trên
                        nBreakCharIdx = sLineText.LastIndexOf(" ")
                        'nếu có ký tự trắng trong chuỗi trên
                        If (nBreakCharIdx > 0) Then
                            ' A space after position 0 breaks the line there, and the text after
                            ' it carries on.
                            nCountLine += 1
                            sText = sText.Substring(nBreakCharIdx + 1, sText.Length - (nBreakCharIdx + 1))
                            index = 0
                        Else
                            'không có kí tự trắng => kéo 1 từ đó xuống dòng
                            nCountLine += 1
                            ' With no usable space, the whole prefix, including the character that
                            ' overflowed, counts as one line.
                            sText = sText.Substring(index, sText.Length - index)
                            index = 0
                        End If
                    End If

                End If
                index += 1
            End While
        Else
            'kiểm tra enter
            While sText.Length > 0
                If index > sText.Length Then
                    nCountLine += 1
                    Exit While
                End If
                'lấy 1 chuỗi có độ dài là biến index trong text
                sLineText = sText.Substring(0, index)
                'chỉ số xuống dòng trong chuỗi trên
                nEnterCharIdx = sLineText.LastIndexOf(ControlChars.Lf)
                'nếu chuỗi có xuống dòng
                If (nEnterCharIdx >= 0) Then
                    nCountLine += 1
                    sText = sText.Substring(nEnterCharIdx + 1, sText.Length - (nEnterCharIdx + 1))
                    index = 0
                End If
                index += 1
            End While
        End If

        Dim sChar As String = "X"
        Dim tsingle As SizeF
        tsingle = g.MeasureString(sChar, f)
        g.Dispose()
        _NrLines = nCountLine
        ' Example: 3 lines with an "X" height of 14 give 42.
        nTextHeight = CInt(tsingle.Height * nCountLine)

        Return nTextHeight
    End Function


End Class
