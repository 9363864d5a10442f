' Measures text and page sizes for report printing: it turns a string, font name, point size and
' bold flag into a printable width or height, and turns a paper-size and orientation code into
' page dimensions with a label. Width measurement goes through one shared Graphics object, basGrp,
' which is created by whichever measuring method runs first. Shared dictionaries cache fonts and
' measured widths for the life of the process. The getTextWidth overloads lead into the
' five-argument getTextWidth2, while the four-argument getTextWidth2 splits multi-line text and
' measures each line with getCharWidth. Option Compare Text makes the file's InStr searches
' case-insensitive.
Option Compare Text

Imports System.Drawing
Imports System.Drawing.Printing
Imports System.Runtime.InteropServices

Public Class comPrinter

    'printer   '1.報表格式輸出/2:VSPrinter/3:listBox/
    Enum prtCom

        devWin = 1
        devPrt = 2
        devPrt2 = 3
        devPrt3 = 4
        devFil = 5
        devGrp = 7
        devWrd = 8
        devXls = 9
        devLog = 10
        devScr = 11 '複製到截圖
    End Enum

    ''' <summary>
    ''' Holds one set of font settings; a single shared instance lives in sCommFont.
    ''' </summary>
    Public Class TypeCommFont
        ' commFont
        Public fontSize As Single
        Public fontBold As Integer
        Public fontItalic As Integer
        Public fontName As String
        Public fontColor As Integer
        Public fontUnderline As Integer
        Public fLen As Single
        Public format As String
        Public charWidths As Integer     ''每個字符寬度
        Public charHeight As Integer     ''每個字符高度
    End Class

    '
    Public Shared sPrinter As Integer = prtCom.devFil '5-1.報表格式輸出/2:VSPrinter/3:listBox/4:筆者Printer
    Public Shared sCommFont As New TypeCommFont
    Public Shared gDevice As String
    Public Shared gPrtNoselect As Integer
    Public Shared gOldOrient As Integer
    ''' <summary>
    ''' Shared measuring surface that is never replaced once created. getCharWidth creates it from
    ''' printer graphics in Pixel units, and getTextWidth2 creates it from Basegraph in Display
    ''' units, so its units depend on which of them ran first.
    ''' </summary>
    Public Shared basGrp As System.Drawing.Graphics = Nothing
    Public Shared sChgSizeRt As Single      ''表格AUTO小號印表機縮小
    Public Shared sFontItalic As Integer = -1 ''字體斜體
    Public Shared sFontBold As Integer = -1   ''字體粗體
    Public Shared sUnderLine As Integer = -1 ''加底線
    Public Shared sChgSizeMk As Integer   ''＊＊無效＊＊表格AUTO寬度小者,字體
    ''' <summary>
    ''' The last font built by getCharWidth; each call disposes it and builds a new one.
    ''' </summary>
    Public Shared basFont As Font   ''表格AUTO寬度小者,字體
    ''' <summary>
    ''' Line count of the most recent text passed to the four-argument getTextWidth2.
    ''' </summary>
    Public Shared basBrCnt As Integer   ''求文字為幾行  20140105
    '
    Public Shared sPrtCancel As Integer ''1.取消列印/0
    ''' <summary>
    ''' These caches are never cleared, so fonts stay alive and widths keep the units basGrp had
    ''' when they were first measured. Each key joins the name, size and numeric style with '|'.
    ''' </summary>
    Private Shared ReadOnly FontCache As New System.Collections.Generic.Dictionary(Of String, Font)(200)
    Private Shared ReadOnly WidthCache As New System.Collections.Generic.Dictionary(Of String, Double)(20000)
    Private Shared ReadOnly DotWidthCache As New System.Collections.Generic.Dictionary(Of String, Double)(200)
    Private Shared ReadOnly Dot2WidthCache As New System.Collections.Generic.Dictionary(Of String, Double)(200)


    ''' <summary>
    ''' Returns one shared Font for each name, size and style, and any non-zero bold value means
    ''' Bold. Callers must not dispose the result, because later calls return the same object.
    ''' </summary>
    Private Shared Function GetFontCached(fontName As String, size As Single, bold As Integer) As Font
        Dim style As FontStyle = If(bold = 0, FontStyle.Regular, FontStyle.Bold)
        Dim key As String = fontName & "|" & size & "|" & CInt(style)
        Dim f As Font = Nothing
        If FontCache.TryGetValue(key, f) Then Return f
        f = New Font(fontName, size, style)
        FontCache(key) = f
        Return f
    End Function

    ''' <summary>
    ''' Needs basGrp to exist already; the five-argument getTextWidth2 creates it before calling
    ''' here.
    ''' </summary>
    Private Shared Function MeasureCached(text As String, font As Font) As Double
        Dim key As String = text & "|" & font.Name & "|" & font.Size & "|" & CInt(font.Style)
        Dim w As Double
        If WidthCache.TryGetValue(key, w) Then Return w
        w = basGrp.MeasureString(text, font).Width
        WidthCache(key) = w
        Return w
    End Function

    ''' <summary>
    ''' Width of a single '.', cached per font. Together with MeasureDot2 it estimates the fixed
    ''' padding that MeasureString adds to each measurement.
    ''' </summary>
    Private Shared Function MeasureDot(font As Font) As Double
        Dim key As String = font.Name & "|" & font.Size & "|" & CInt(font.Style)
        Dim w As Double
        If DotWidthCache.TryGetValue(key, w) Then Return w
        w = basGrp.MeasureString(".", font).Width
        DotWidthCache(key) = w
        Return w
    End Function

    Private Shared Function MeasureDot2(font As Font) As Double
        Dim key As String = font.Name & "|" & font.Size & "|" & CInt(font.Style)
        Dim w As Double
        If Dot2WidthCache.TryGetValue(key, w) Then Return w
        w = basGrp.MeasureString("..", font).Width
        Dot2WidthCache(key) = w
        Return w
    End Function

    '***印表格式字體檢查
    Public Shared Function getCharWidth(ByVal lText As String, ByVal lFont As String, ByVal lSize As Single, ByVal lBold As Integer) As Double

        Dim sRtn As Double

        ' The Font constructor rejects a size of zero or less, so such sizes become 12.
        If lSize <= 0 Then lSize = 12

        If basGrp Is Nothing Then
            basGrp = sysPrint.CreateGraphics
            basGrp.PageUnit = GraphicsUnit.Pixel
        End If

        If basFont IsNot Nothing Then basFont.Dispose()
        basFont = New Font(common.setFontNamePlus(lText, lFont, 0), lSize)
        ' By default MeasureString ignores trailing spaces, so appending a narrow 'i' makes them
        ' count. The result is then scaled by sysPrint.textUnit.
        sRtn = basGrp.MeasureString(lText + "i", basFont).Width * sysPrint.textUnit

        Return sRtn
    End Function

    '
    '依照字型大小/字型/字數-取得物件寬度
    Public Shared Function getTextWidth(ByVal lKind As Integer, ByVal lText As String, ByVal lFont As String, ByVal lSize As Single, ByVal lBold As Integer) As Double
        Dim tWidth As Single
        Dim tWidth2 As Single


        If lSize <= 0 Then lSize = 12

        ' Kind 1 measures the rendered text. Kind 2 estimates from the character count as
        ' getTextLen × size × 10, so 4 characters at size 12 give 480. Kind 3 takes the larger of
        ' the two, and any other kind returns 0.
        Select Case lKind
            Case 1  '字字等距
                ' This call resolves to the four-argument ByRef overload, which measures with kind
                ' 1 through getTextWidth2.
                tWidth = getTextWidth(lText, lFont, lSize, lBold)
            Case 2  '字數
                tWidth = common.getTextLen(lText) * lSize * 10

            Case 3  '字字等距或字數
                tWidth2 = common.getTextLen(lText) * lSize * 10
                tWidth = getTextWidth(lText, lFont, lSize, lBold)
                If tWidth2 > tWidth Then tWidth = tWidth2
        End Select
        Return tWidth
    End Function

    Public Shared Function getTextWidth(ByRef lText As String, ByRef lFont As String, ByRef lSize As Single, ByRef lBold As Integer) As Double
        Return getTextWidth2(1, lText, lFont, lSize, lBold)
    End Function

    '支援其他橫式與直書均可流程
    Public Shared Function getTextWidth2(ByRef lKind As Integer _
                       , ByRef lText As String, ByRef lFont As String _
                       , ByRef lSize As Single, ByRef lBold As Integer) As Double
        ''目的:傳回容納 Text 的字串所需的字串矩形的最小寬度
        ''作用:依照字型大小/字型/字數-取得物件寬度
        ''lKind 1:判斷全型空白比對整串或個別,2以.判斷
        Dim ObjFont As Font          ''物件：設定字型的屬性
        Dim dDotWidth As Double
        Dim dDot2Width As Double      ''2個小數點位置
        Dim dDot3Width As Double      ''加全型空白後
        Dim dTextWidth As Double

        Dim dRate As Double

        ' lSize is ByRef, so a non-positive size is also rewritten to 12 in the caller's variable.
        If lSize <= 0 Then lSize = 12

        If basGrp Is Nothing Then
            basGrp = sysPrint.Basegraph.CreateGraphics
            basGrp.PageUnit = GraphicsUnit.Display
        End If


        ObjFont = GetFontCached(common.setFontNamePlus(lText, lFont, 0), lSize, lBold)

        dDotWidth = MeasureDot(ObjFont)

        dDot2Width = MeasureDot2(ObjFont)

        ' Measuring '.' twice counts the per-call padding twice, while '..' counts it once, so
        ' this value is half that padding. With '.' = 10 and '..' = 14, the result is (20 − 14) /
        ' 2 = 3.
        dDot3Width = (dDotWidth * 2 - dDot2Width) / 2


        dTextWidth = MeasureCached(lText, ObjFont)

        Select Case lKind
            Case Is <= 1   '判斷為一般
                ' If Trim changes the length, the text has leading or trailing spaces. The half
                ' padding is removed only when the text also holds a full-width space.
                If (Len(Trim(lText)) <> Len(lText)) Then '如果左邊有留空格
                    If (InStr(lText, "　") > 0) Then  '並且有空白
                        dTextWidth = dTextWidth - dDot3Width
                    End If
                End If
            Case 2
                If (Len(Trim(lText)) <> Len(lText)) Then '如果左邊有留空格
                    ' When the text has edge spaces, a trailing '.' is appended so trailing spaces
                    ' get measured. The dot's own width is then subtracted and the half padding
                    ' added.
                    dTextWidth = MeasureCached((lText & "."), ObjFont) - dDotWidth + dDot3Width
                Else
                    dTextWidth = dTextWidth - dDot3Width    '扣除.2個的寬度
                End If
        End Select

        '
        dRate = If(sysPrint.textUnit <= 1, 1.0, 14.8)

        getTextWidth2 = dTextWidth * dRate
    End Function
    Public Shared Function getTextWidth2(ByVal lText As String _
                       , ByVal lFont As String, ByVal lSize As Single _
                       , ByVal lBold As Integer) As Double
        Dim sLine As String
        Dim lLen As Single, lWidth As Single
        Dim bX As Integer, eX As Integer

        Dim lcnt As Integer

        ' Everything from the first '@' onward is dropped before measuring.
        If InStr(lText, "@") > 0 Then
            lText = Mid(lText, 1, InStr(lText, "@") - 1)

        End If

        lWidth = 0 : lLen = 0 : bX = 1
        lcnt = 1

        ' '#cr#', '<br>' and common.sRtnMark all become line feeds, so each one marks a line
        ' break.
        lText = common.getReplace(lText, "#cr#", vbLf)
        lText = common.getReplace(lText, "<br>", vbLf)

        '--FT & 彙總表
        lText = common.getReplace(lText, common.sRtnMark, vbLf)

        ' Measures each line with getCharWidth and keeps the widest. For example, 'AB<br>CDE'
        ' gives two lines, sets basBrCnt to 2, and returns the width of 'CDE' if that line is
        ' wider. Empty text still makes one pass, which measures only the appended 'i'.
        Do
            eX = InStr(bX, lText, vbLf)
            If eX > 0 Then
                sLine = Mid(lText, bX, eX - bX)
                bX = eX + 1
                lcnt = lcnt + 1
            Else
                sLine = Mid(lText, bX)
            End If
            lLen = getCharWidth(sLine, lFont, lSize, lBold)
            If lLen > lWidth Then lWidth = lLen


        Loop Until eX <= 0
        '取的多少行
        basBrCnt = lcnt
        Return lWidth
    End Function
    '--求行寬
    Public Shared Function getFormatWidth(ByVal lFmt As String, ByVal lFont As String, ByVal lSize As Single, ByVal lBold As Integer) As Double
        ' Estimates the width from the format's length as getFormatLen × size × 10, divided by
        ' sysPrint.TwipUnit.
        getFormatWidth = common.getFormatLen(lFmt) * lSize * 10 / sysPrint.TwipUnit
    End Function
    ''' <summary>
    ''' Height is size × 20, the ratio of twips to points; the text itself is not examined.
    ''' </summary>
    Public Shared Function getTextHeight(ByVal lText As String, ByVal lFont As String, ByVal lSize As Single, ByVal lBold As Integer) As Double
        ''目的:傳回Text的字串所需矩形的高度
        getTextHeight = lSize * 20
    End Function

    '**********************
    Sub getLeftShift()

    End Sub

    '取紙張-適合用途
    Public Shared Function getDevice(lPaperKind As Integer, ByRef lWidth As Single, ByRef lHeight As Single) As String
        ' Splits a two-digit code: the tens digit is the paper size and the units digit the
        ' orientation. So 92 becomes paper 9 (A3) with orientation 2 (landscape).
        Return getDevice(Int(lPaperKind / 10), lPaperKind Mod 10, lWidth, lHeight)
    End Function

    '未選擇印表機取用印表機的可用紙張
    Public Shared Function getDevice(ByVal lPaperSize As Integer, ByVal lPrtOrient As Integer,
                                     ByRef lWidth As Single, ByRef lHeight As Single) As String
        ''P.S:自動拉頁抓不到走下方程式
        ''設定新的紙張方向
        Dim old_orient As String
        ''目的:設定預設印表機以目前設定來列印

        If lPrtOrient > 0 Then gOldOrient = lPrtOrient '預設第一頁的方向為直向
        ' A positive orientation is stored in gOldOrient, and passing 0 reuses the last stored
        ' one. The result starts with the paper and orientation digits, such as '92- ' for A3
        ' landscape, and then gets the paper name and orientation label.
        getDevice = Format(lPaperSize, "") + Format(gOldOrient, "") + "- "
        Select Case lPaperSize
            ' Sizes are in twips (1440 per inch); for example, Letter at 12240 × 15840 is 8.5 × 11
            ' inches. An unlisted paper size adds no name and leaves lWidth and lHeight as the
            ' caller passed them.
            Case 0, 1
                getDevice = getDevice + "A4"
                lWidth = 11907 '841
                lHeight = 16839 '1189
            Case 2
                getDevice = getDevice + "B4"
                lWidth = 14571  '1260
                lHeight = 20638 '1782
            Case 3
                getDevice = getDevice + "B5"
                lWidth = 9979 '719
                lHeight = 14175 '1021
            Case 4
                getDevice = getDevice + "Letter"
                lWidth = 12240 '858
                lHeight = 15840 '1122
            Case 5
                getDevice = getDevice + "LGL"
                lWidth = 12240 '858
                lHeight = 20160 '1452
            Case 6

                getDevice = getDevice + "A5"
                lWidth = 8391 '595
                lHeight = 11907 '841
            Case 7
                getDevice = getDevice + "C5"
                lWidth = 9185.4
                lHeight = 12984.3
            Case 8
                getDevice = getDevice + "16開"
                lWidth = 11060 '640.2 '782
                lHeight = 15155 '912.6  '1082
            Case 9
                getDevice = getDevice + "A3"
                lWidth = 16856 '1191
                lHeight = 23835 '1684
            Case 10
                getDevice = getDevice + "特定格式"
                lWidth = 16612  '總寬168.125
                lHeight = 30240  '總高297.918

        End Select
        ' Orientation 2 swaps width and height, so A3 landscape returns 23835 × 16856. Values
        ' other than 0, 1 and 2 add no label and keep portrait dimensions.
        Select Case gOldOrient    '1.直向/2.橫向
            Case 0, 1
                getDevice = getDevice + "直式"
            Case 2
                getDevice = getDevice + "橫式"
                old_orient = lWidth
                lWidth = lHeight
                lHeight = old_orient
        End Select
    End Function


End Class
