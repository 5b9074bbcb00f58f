''' <summary>
''' Lays out a vertical stack of review elements on a panel by keeping a moving cursor. Each
''' element's size comes from the space left to the right of the cursor. The constructor fixes the
''' panel width, the indents and the starting cursor for the "T1" template. Each ComputeControlSize
''' call then sizes one element at the cursor, moves the cursor below it to the indent of the next
''' level, and stretches the panel height, setting the scrollbar flag, once the cursor passes the
''' bottom. Text heights come either from GetHeightText, which wraps the public _Text by measuring
''' it, or from a CustomBox given the available width. LineFeed returns the cursor to a section's
''' indent without moving it down.
''' </summary>
Public Class ReviewProcessor


    Private _PanelSize As Size
    Private _ToolbarSize As Size
    ''' <summary>
    ''' Set to True as soon as any element's bottom reaches the panel height; after the constructor
    ''' nothing sets it back to False.
    ''' </summary>
    Private _ScrollBar As Boolean
    Private _ScrollBarSize As Size

    ''' <summary>
    ''' Cursor for the next element. Its X decides the width offered to that element. Read
    ''' TCurrentControlLocation before calling ComputeControlSize to get an element's position,
    ''' because the call moves the cursor past that element.
    ''' </summary>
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

    ''' <summary>
    ''' Text that the integer overload of ComputeControlSize wraps and measures; CharsNumber plays
    ''' no part in that. It must be set before each text element is sized, and a Nothing value fails
    ''' at the Replace call in GetHeightText.
    ''' </summary>
    Public _Text As String
    Private _CharsNoPerLineCategory As Integer
    Private _CharsNoPerLineQuestion As Integer
    Private _CharsNoPerLineAnswer As Integer
    Private _LineHeight As Integer
    Private _YIndent As Integer
    Private _XIndent As Integer
    Private _XCFRCodeIndent As Integer
    Private _XSMKCodeIndent As Integer
    Private _XQuestionIndent As Integer

    ''' <summary>
    ''' Both hold what the last GetHeightText call found: the line count, and the single-line width
    ''' plus 3. The "CLink" case reads them.
    ''' </summary>
    Private _NrLines As Integer
    Private _TextWidth As Integer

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
            ' The scrollbar height follows the panel height, which grows as elements are added, so
            ' it is refreshed on every read rather than stored once.
            _ScrollBarSize.Height = _PanelSize.Height
            Return _ScrollBarSize
        End Get

    End Property

    Public ReadOnly Property TCurrentControlLocation() As Point
        Get
            Return _CurrentControlLocation
        End Get
    End Property

    Public Sub New(ByVal Template As String, ByVal ClientRect As Rectangle, ByVal YIndent As Integer)
        MyBase.New()
        ' Only "T1" is handled. Any other template leaves every field at its default, including a
        ' Nothing font and a zero-size panel.
        Select Case Template
            Case "T1"
                _Font = New Font(Common.objDAL.GetFaceFont(), Common.objDAL.GetSizeFont(), FontStyle.Regular)
                _CharsNoPerLineCategory = 40
                _CharsNoPerLineQuestion = 39
                _CharsNoPerLineAnswer = 35
                _LineHeight = 18
                _ScrollBarSize.Width = 10

                ' Example: a client width of 300 gives a panel width of 290, leaving the 10
                ' scrollbar pixels outside the panel.
                _PanelSize.Width = ClientRect.Width - _ScrollBarSize.Width
                _PanelSize.Height = ClientRect.Height - _ToolbarSize.Height

                _XIndent = 2
                ' The caller's Y offset is moved down 5 pixels; with YIndent 10 the cursor starts
                ' at (2, 15).
                _YIndent = YIndent + 5
                _XCFRCodeIndent = 10
                _XSMKCodeIndent = 25
                _XQuestionIndent = 50
                _CurrentControlLocation.X = _XIndent
                _CurrentControlLocation.Y = _YIndent
                _ScrollBar = False
        End Select


    End Sub 'New

    ''' <summary>
    ''' Sizes a text element at the cursor and moves the cursor below it. Width is the panel width
    ''' minus the cursor X, and height comes from wrapping _Text at that width. CharsNumber is used
    ''' only by "Spacer", as a pixel gap. "Spacer" and any unknown ViewElement return an empty Size.
    ''' </summary>
    Public Function ComputeControlSize(ByVal CharsNumber As Integer, ByVal ViewElement As String) As Size
        ' A 1 by 1 bitmap supplies a Graphics for measuring text without a control; both are
        ' disposed at the end.
        Dim bmpTemp As New Bitmap(1, 1)
        Dim g As Graphics = Graphics.FromImage(bmpTemp)
        Select Case ViewElement
            Case "Category"
                Dim CategorySize As Size
                ' Example: with the cursor at (2, 15) on a 290-wide panel the width is 288. If
                ' _Text wraps to 2 lines and "X" measures 14 high, the height is 28 and the cursor
                ' moves to (2, 43).
                CategorySize.Width = _PanelSize.Width - _CurrentControlLocation.X
                CategorySize.Height = GetHeightText(g, _Text, _Font, CategorySize.Width)
                _CurrentControlLocation.X = _XIndent
                _CurrentControlLocation.Y += CategorySize.Height
                ComputeControlSize = CategorySize
            Case "Spacer"
                _CurrentControlLocation.X = _XIndent
                _CurrentControlLocation.Y += CharsNumber
            Case "CFR"
                Dim CategorySize As Size
                CategorySize.Width = _PanelSize.Width - _CurrentControlLocation.X
                CategorySize.Height = GetHeightText(g, _Text, _Font, CategorySize.Width)
                ' After a CFR code the cursor X goes to the SMK indent (25), and after SMK to the
                ' question indent (50), so each level starts further right on the next row.
                _CurrentControlLocation.X = _XSMKCodeIndent
                _CurrentControlLocation.Y = _CurrentControlLocation.Y + CategorySize.Height
                ComputeControlSize = CategorySize
            Case "SMK"
                Dim SMKSize As Size
                SMKSize.Width = _PanelSize.Width - _CurrentControlLocation.X
                SMKSize.Height = GetHeightText(g, _Text, _Font, SMKSize.Width)
                _CurrentControlLocation.X = _XQuestionIndent
                _CurrentControlLocation.Y = _CurrentControlLocation.Y + SMKSize.Height
                ComputeControlSize = SMKSize
            Case "Question"
                Dim QuestionSize As Size
                QuestionSize.Width = _PanelSize.Width - _CurrentControlLocation.X
                QuestionSize.Height = GetHeightText(g, _Text, _Font, QuestionSize.Width)
                _CurrentControlLocation.X = _XQuestionIndent
                _CurrentControlLocation.Y = _CurrentControlLocation.Y + QuestionSize.Height
                ComputeControlSize = QuestionSize
            Case "CLink"
                Dim CLinkSize As Size
                CLinkSize.Width = _PanelSize.Width - _CurrentControlLocation.X
                CLinkSize.Height = GetHeightText(g, _Text, _Font, CLinkSize.Width)
                ' A link that fits on one line is narrowed to its measured width plus 3 instead of
                ' taking the full remaining width. Both stored values are then cleared so a later
                ' link cannot reuse them.
                If _NrLines = 1 Then
                    CLinkSize.Width = _TextWidth
                    _TextWidth = 0
                    _NrLines = 0
                End If
                _CurrentControlLocation.X = _XQuestionIndent
                _CurrentControlLocation.Y = _CurrentControlLocation.Y + CLinkSize.Height
                ComputeControlSize = CLinkSize

        End Select

        ' Runs for every ViewElement, unknown ones included. The panel height is stretched to the
        ' cursor Y, so TPanelSize and TScrollBarSize grow together and ScrollBar turns on.
        If _CurrentControlLocation.Y >= _PanelSize.Height Then
            _PanelSize.Height = _CurrentControlLocation.Y
            _ScrollBar = True
        End If
        g.Dispose()
        bmpTemp.Dispose()
    End Function

    ''' <summary>
    ''' Same cursor rules as the integer overload, but the height comes from the CustomBox. Its
    ''' TextWidth is assigned the available width before TextHeight is read. There is no "Spacer" or
    ''' "CLink" case here; other names return an empty Size and leave the cursor where it is.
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
            Case "CFR"
                Dim CategorySize As Size
                CategorySize.Width = _PanelSize.Width - _CurrentControlLocation.X
                objCustomBox.TextWidth = CategorySize.Width
                CategorySize.Height = objCustomBox.TextHeight
                _CurrentControlLocation.X = _XSMKCodeIndent
                _CurrentControlLocation.Y = _CurrentControlLocation.Y + CategorySize.Height
                ComputeControlSize = CategorySize
            Case "SMK"
                Dim SMKSize As Size
                SMKSize.Width = _PanelSize.Width - _CurrentControlLocation.X
                objCustomBox.TextWidth = SMKSize.Width
                SMKSize.Height = objCustomBox.TextHeight
                _CurrentControlLocation.X = _XQuestionIndent
                _CurrentControlLocation.Y = _CurrentControlLocation.Y + SMKSize.Height
                ComputeControlSize = SMKSize
            Case "Question"
                Dim QuestionSize As Size
                QuestionSize.Width = _PanelSize.Width - _CurrentControlLocation.X
                objCustomBox.TextWidth = QuestionSize.Width
                QuestionSize.Height = objCustomBox.TextHeight
                _CurrentControlLocation.X = _XQuestionIndent
                _CurrentControlLocation.Y = _CurrentControlLocation.Y + QuestionSize.Height
                ComputeControlSize = QuestionSize

        End Select

        If _CurrentControlLocation.Y >= _PanelSize.Height Then
            _PanelSize.Height = _CurrentControlLocation.Y
            _ScrollBar = True
        End If
    End Function

    ''' <summary>
    ''' Moves the cursor back to a section's left indent on the same row. An unrecognised section
    ''' leaves LeftIndent at 0, which puts X at the panel's left edge.
    ''' </summary>
    Public Sub LineFeed(ByVal Section As String)
        Dim LeftIndent As Integer
        Select Case Section
            Case "CFR"
                LeftIndent = _XCFRCodeIndent
            Case "SMK"
                LeftIndent = _XSMKCodeIndent
            Case "Question"
                LeftIndent = _XQuestionIndent
        End Select
        _CurrentControlLocation.X = LeftIndent
    End Sub

    ''' <summary>
    ''' Counts how many lines text takes when wrapped at desWidth, and returns that count times the
    ''' height of "X" in font f. Tabs become 7 spaces first. It also stores the full single-line
    ''' width plus 3 in _TextWidth and the line count in _NrLines, which the "CLink" case uses.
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
            ' Word wrap by measuring prefixes happens only when the whole text is wider than
            ' desWidth; otherwise only CR LF pairs split lines.
            While sText.Length > 0
                ' Once the prefix length passes the remaining text, what is left fits on one more
                ' line. Empty text never enters the loop and gives height 0.
                If index > sText.Length Then
                    nCountLine += 1
                    Exit While
                End If
                'lấy 1 chuỗi có độ dài là biến index trong text
                sLineText = sText.Substring(0, index)
                'chỉ số xuống dòng trong chuỗi trên
                nEnterCharIdx = sLineText.LastIndexOf(vbCrLf)
                'nếu chuỗi có xuống dòng
                If (nEnterCharIdx >= 0) Then
                    nCountLine += 1
                    ' Drops everything through the 2-character CR LF pair and restarts the prefix.
                    ' Example: "ab" CR LF "cd" counts a line at prefix length 4, which leaves
                    ' "cd". It counts a second line when index reaches 3, giving 2 lines.
                    sText = sText.Substring(nEnterCharIdx + 2, sText.Length - (nEnterCharIdx + 2))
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
                            ' Only a space after position 0 counts as a break; a prefix whose only
                            ' space is at position 0 is cut like an unbroken word.
                            nCountLine += 1
                            ' Keeps the text after the last space; the words before it form the
                            ' line just counted.
                            sText = sText.Substring(nBreakCharIdx + 1, sText.Length - (nBreakCharIdx + 1))
                            index = 0
                        Else
                            'không có kí tự trắng => kéo 1 từ đó xuống dòng
                            nCountLine += 1
                            ' With no usable space, the whole prefix, including the character that
                            ' overflowed, is dropped as one line.
                            sText = sText.Substring(index, sText.Length - index)
                            index = 0
                        End If
                    End If

                End If
                ' index was reset to 0 above, so after a break the next prefix has length 1.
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
                nEnterCharIdx = sLineText.LastIndexOf(vbCrLf)
                'nếu chuỗi có xuống dòng
                If (nEnterCharIdx >= 0) Then
                    nCountLine += 1
                    sText = sText.Substring(nEnterCharIdx + 2, sText.Length - (nEnterCharIdx + 2))
                    index = 0
                End If
                index += 1
            End While
        End If

        Dim sChar As String = "X"
        Dim tsingle As SizeF
        tsingle = g.MeasureString(sChar, f)
        ' Height is the line count times the height of a single "X". Example: 3 lines at 14 pixels
        ' give 42.
        _NrLines = nCountLine
        nTextHeight = CInt(tsingle.Height * nCountLine)
        Return nTextHeight
    End Function
End Class
