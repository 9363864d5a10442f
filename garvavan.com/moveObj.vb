' Provides a movable, resizable selection frame laid over a layout panel, along with the
' hit-testing and painting of the layout items it edits. addShow loads each item from the subCom
' field, constant, line, shape or grid record into the 1-based showObj array in pixel units
' (record units times DotUnit). getObjIndex maps a click to an item, setOjbect fits this control
' and its eight handles over that item, and the mouse handlers move or resize the control.
' unsetObject writes the frame back into showObj, setObjToFld snaps and rounds it into the record,
' and paintData redraws the panel. Screen position is always stored position times gDispRate minus
' the scroll offsets curPlusX and curPlusY.
Option Compare Text
Option Strict Off
Option Explicit On
Imports System.Data.OleDb
Imports System.IO.Compression
Imports System.Drawing.Drawing2D
Imports System.Math
Public Class moveObj
  ''' <summary>
  ''' One layout item as held by the editor: top, left, width and height are unscaled pixels, attr
  ''' picks the record kind (1 line, 2 field, 3 constant, 4 shape, 6 grid) and idx is the index in
  ''' that kind's record list.
  ''' </summary>
  Public Class typeMoveObj
    Public top As Single
    Public left As Single
    Public orgTop As Single
    ''' <summary>
    ''' Position as loaded by setFldToObj; later edits in this class change only top and left.
    ''' </summary>
    Public orgLeft As Single
    Public width As Single
    Public height As Single
    Public attr As Integer
    Public idx As Integer
    ''' <summary>
    ''' Integer flag, nonzero when the item is drawn and can be hit; setFldToObj copies it from the
    ''' record.
    ''' </summary>
    Public enable As Integer
    Public desc As String
    Public format As String
  End Class
  ''' <summary>
  ''' Handle size in pixels; changeMarkPos also uses it as the minimum frame width and to inset the
  ''' right and bottom handles.
  ''' </summary>
  Public objSize As Single = 6
  ''' <summary>
  ''' Half a handle, subtracted to centre the middle handles on an edge and used as the minimum
  ''' frame height.
  ''' </summary>
  Public objSizeS As Single = 3
  Public objSizeB As Single = 30
  Public objSizeM As Single = 100
  ''' <summary>
  ''' Items are stored from index 1 with slot 0 left empty; addShow keeps the upper bound at or
  ''' above showCnt.
  ''' </summary>
  Public showObj() As typeMoveObj
  Public showCnt As Integer = 0
  Public grp As Graphics
  Public gprt As sysPrint
  ''' <summary>
  ''' Zoom factor between stored pixel coordinates and screen pixels.
  ''' </summary>
  Public gDispRate As Single = 1
  Public mainPanel As Panel
  Public mainHScroll As HScrollBar
  Public mainVScroll As VScrollBar
  Public moveList As ListBox
  Public moveMsg As Label
  Public xLine As Label
  Public yLine As Label
  Public xLine2 As Label
  Public yLine2 As Label
  ''' <summary>
  ''' Corner the guide labels track: 1 top-left, 2 bottom-left, 3 top-right, 4 bottom-right, 5
  ''' chosen per item by getLineMark; setLineMark hides the guides for 0 and 9.
  ''' </summary>
  Public lineMark As Integer = 1
  Public sspGrid As DataGridView
  ''' <summary>
  ''' Thresholds for getObjIndex: with lKind 0 or 1 a line item is hit only when it is lower than
  ''' gShpHeight or narrower than gShpWidth.
  ''' </summary>
  Public gShpHeight As Single = 160
  Public gShpWidth As Single = 160
  Public gTick As Long = 0

  Private Sub moveObj_Load(sender As Object, e As EventArgs) Handles Me.Load

  End Sub
  ''' <summary>
  ''' Draws a one-pixel blue outline around the frame; subtracting one keeps the right and bottom
  ''' edges inside the client area.
  ''' </summary>
  Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
    MyBase.OnPaint(e)
    Using p As New Pen(Color.Blue, 1)
      e.Graphics.DrawRectangle(p, 0, 0, Me.Width - 1, Me.Height - 1)
    End Using
  End Sub
  ''' <summary>
  ''' Must run before the other members: it stores the host panel, scroll bars, choice list, message
  ''' label and both pairs of guide labels, and creates the print helper used by paintData.
  ''' </summary>
  Public Sub setInit(ByVal lmainPanel As Panel, ByVal lmainHScroll As HScrollBar, ByVal lMainVScroll As VScrollBar, ByVal lmoveList As ListBox, ByVal lXLine As Label, ByVal lYLine As Label, ByVal lXLine2 As Label, ByVal lYLine2 As Label, ByVal lmoveMsg As Label)
    mainPanel = lmainPanel
    moveList = lmoveList
    moveMsg = lmoveMsg
    mainHScroll = lmainHScroll
    mainVScroll = lMainVScroll
    xLine = lXLine
    yLine = lYLine
    xLine2 = lXLine2
    yLine2 = lYLine2
    grp = mainPanel.CreateGraphics()
    gprt = New sysPrint()
  End Sub
  ''' <summary>
  ''' The grid stored here supplies the rows and columns drawn for a grid item (attr 6), so it must
  ''' be set before such an item is painted.
  ''' </summary>
  Public Sub setGrid(lGrid As DataGridView)
    sspGrid = lGrid

  End Sub
  ''' <summary>
  ''' Current drag mode: 0 idle, 1 to 8 the handle being dragged, 9 moving the whole frame.
  ''' </summary>
  Dim chgSize As Integer = 0
  ''' <summary>
  ''' Holds chgSize while changeMarkPos runs; mouse up does not reset it, so after the first move
  ''' event it stays nonzero.
  ''' </summary>
  Dim orgChgSize As Integer = 0
  Dim chgSizeCnt As Integer
  ''' <summary>
  ''' Press point inside the pressed control; the move mode and resize modes 5 and 6 measure offsets
  ''' from it.
  ''' </summary>
  Dim prvX As Single, prvY As Single
  Dim prvWidth As Single, prvHeight As Single
  Dim curX As Single, curY As Single
  Dim curWidth As Single, curHeight As Single
  ''' <summary>
  ''' Extra height below the item area; changeMarkPos(0) clears it and unsetObject and setOjbect
  ''' subtract it from the frame height.
  ''' </summary>
  Dim curHeightPlus As Single
  Dim curMouseX As Single, curMouseY As Single
  ''' <summary>
  ''' Scroll offsets in screen pixels, copied from the scroll bars when paintData runs; the T
  ''' versions are the same offsets divided by DotUnit.
  ''' </summary>
  Public curPlusX As Single = 0
  Public curPlusY As Single = 0
  Public curPlusXT As Single = 0
  Public curPlusYT As Single = 0

  ''' <summary>
  ''' Item the frame is currently over; nonzero means unsetObject will write the frame back into it.
  ''' </summary>
  Public curIdx As Integer = 0
  ''' <summary>
  ''' Last item given to setOjbect; getLineMark reads its kind.
  ''' </summary>
  Public focusIdx As Integer = 0
  ''' <summary>
  ''' Pixels per record unit: records hold positions in these units and showObj holds them
  ''' multiplied by this value.
  ''' </summary>
  Public DotUnit As Single = 8
  ''' <summary>
  ''' Item drawn in red by paintData; set by getObjIndex and setObjToFld.
  ''' </summary>
  Public curObjIdx As Integer = 0

  ''' <summary>
  ''' Snap setting from setAlign; AlignTag2 is the matching snap step in pixels used by setObjToFld.
  ''' </summary>
  Public AlignTag As Integer = 1
  Public AlignTag2 As Integer = 1
  ''' <summary>
  ''' Maps settings 1 to 4 to steps of 2, 4, 8 and 16 pixels and 9 to step 1, which turns snapping
  ''' off; 5 to 8 keep the previous step. Example: setAlign(3) gives an 8-pixel step, one record
  ''' unit at the default DotUnit of 8.
  ''' </summary>
  Public Sub setAlign(ByVal lModVal As Integer)
    AlignTag = lModVal

    Select Case AlignTag
      Case 1
        AlignTag2 = 2
      Case 2
        AlignTag2 = 4
      Case 3
        AlignTag2 = 8
      Case 4
        AlignTag2 = 16
      Case 5, 6, 7, 8
      Case 9
        AlignTag2 = 1
    End Select
  End Sub
  ''' <summary>
  ''' The tens digit chooses the guide mode and the units digit the caption mode; values under 10
  ''' use guide mode 5. The division result is converted to Integer, so 23 gives 2.3, guide mode 2
  ''' and caption mode 3, while 7 gives guide mode 5 and caption mode 7.
  ''' </summary>
  Public Sub setLineMark(ByVal lMark As Integer)
    If lMark >= 10 Then
      lineMark = lMark / 10
    Else
      lineMark = 5
    End If
    If lineMark = 0 Or lineMark = 9 Then
      xLine.Visible = False
      yLine.Visible = False
      xLine2.Visible = False
      yLine2.Visible = False
    Else
      xLine.Visible = True
      yLine.Visible = True
      xLine2.Visible = True
      yLine2.Visible = True
    End If
    ' Caption mode for fields in paintData: 0 draws the format text, 1 the whole field name, 2 the
    ' text before the full-width colon in it and 3 the text after it.
    showFldName = lMark Mod 10
  End Sub
  ''' <summary>
  ''' Sets whether a constant's text box is shown on the next setOjbect call, and hides the box for
  ''' now.
  ''' </summary>
  Public Sub editText(ByVal lMark As Integer)
    chgTextMk = lMark
    moveText.Enabled = False
    moveText.Visible = False
  End Sub
  ''' <summary>
  ''' Resets the item list to 11 empty slots and zeroes every index and scroll offset, including the
  ''' scroll bars themselves.
  ''' </summary>
  Public Sub clearShow()
    ReDim showObj(10)
    sspIdx = 0
    curIdx = 0
    focusIdx = 0
    curObjIdx = 0
    showCnt = 0
    curPlusX = 0
    curPlusY = 0
    curPlusXT = 0
    curPlusYT = 0

    mainHScroll.Value = 0
    mainVScroll.Value = 0
  End Sub
  ''' <summary>
  ''' Appends an item at index showCnt and fills it from its record. The array grows by ten whenever
  ''' the count reaches a multiple of ten: at the 10th item the bound goes from 10 to 20, so the
  ''' next index always exists.
  ''' </summary>
  Public Sub addShow(ByVal lAttr As Integer, ByVal lIdx As Integer)
    If showCnt = 0 Then
      ReDim showObj(10)
    End If
    showCnt += 1
    If showCnt Mod 10 = 0 Then
      ReDim Preserve showObj(showCnt + 10)
    End If
    showObj(showCnt) = New typeMoveObj
    With showObj(showCnt)
      .idx = lIdx
      .attr = lAttr
      ' This value is replaced by the record's enable flag in setFldToObj.
      .enable = True
      Call setFldToObj(showCnt)
    End With
  End Sub
  ''' <summary>
  ''' Returns the index of the item under the mouse, or -1 when none or several match; with several,
  ''' it fills moveList with index-desc lines near the first candidate and shows the list. Any item
  ''' already in the frame is committed first through unsetObject.
  ''' </summary>
  Public Function getObjIndex(ByVal lKind As Integer, ByVal e As System.Windows.Forms.MouseEventArgs) As Integer
    Dim i As Integer
    Dim oldX As Single = e.X, oldY As Single = e.Y
    Dim x1 As Single, y1 As Single
    Dim x2 As Single = 999, y2 As Single = 999
    Dim xdif As Single, ydif As Single
    Dim listFound(10) As Integer
    Dim sFound As Integer = 0
    Dim bFound As Integer = -1
    Dim ok As Integer


    curMouseX = e.X
    curMouseY = e.Y
    If moveList.Enabled Then
      moveList.Visible = False
      moveList.Enabled = False
    End If
    Call unsetObject()
    ' Converts screen to stored pixels: with gDispRate 2, curPlusX 100 and e.X 60 the stored x is
    ' 80. x1 and y1 allow one pixel of slack on the top and left edges.
    oldX = (e.X + curPlusX) / gDispRate
    oldY = (e.Y + curPlusY) / gDispRate
    x1 = oldX + 1
    y1 = oldY + 1
    For i = 1 To showCnt
      If Not IsNothing(showObj(i)) Then
        If showObj(i).enable Then

          ' An item is a candidate when the point lies in its box and it passes the kind filter:
          ' lKind 2 or more accepts any kind, lKind 0 or 1 accepts fields, constants and lines not
          ' both at least gShpHeight tall and gShpWidth wide.
          If showObj(i).top <= y1 And showObj(i).top + showObj(i).height >= oldY Then
            If showObj(i).left <= x1 And showObj(i).left + showObj(i).width >= oldX Then
              '圖素 lKind = 0
              '不含線條 lKind = 1
              'only fld or cst lKind = 2
              If lKind >= 2 OrElse (lKind <= 1 AndAlso (showObj(i).attr = 2 OrElse showObj(i).attr = 3 OrElse (showObj(i).attr = 1 AndAlso (showObj(i).height < gShpHeight OrElse showObj(i).width < gShpWidth)))) Then
                ok = 1
                ' Every listed candidate must share the kind of the first one in the list.
                If sFound > 0 Then
                  If showObj(i).attr <> showObj(listFound(0)).attr Then
                    ok = 0
                  End If
                End If
                If ok > 0 Then
                  ' Candidates are ranked by how close their top-left corner is to the point. One
                  ' more than 3 pixels closer on either axis becomes the new best and restarts the
                  ' list; one within 5 pixels of the best on both axes joins it. Example: best at
                  ' ydif 10, xdif 4; a new one at ydif 6 passes 6+3<10, replaces it and is listed
                  ' alone.
                  xdif = Abs(showObj(i).left - oldX)
                  ydif = Abs(showObj(i).top - oldY)
                  If ydif + 3 < y2 Then
                    y2 = ydif
                    x2 = xdif
                    sFound = 0
                  End If
                  If xdif + 3 < x2 Then
                    y2 = ydif
                    x2 = xdif
                    sFound = 0
                  End If
                  If Abs(ydif - y2) < 5 AndAlso Abs(xdif - x2) < 5 Then
                    ' Grows the list by ten when sFound reaches 9, 19 and so on, keeping the bound
                    ' ahead of the next write.
                    If sFound Mod 10 = 9 Then
                      ReDim Preserve listFound(sFound + 10)
                    End If
                    listFound(sFound) = i
                    sFound = sFound + 1
                  End If
                End If
              End If
            End If
          End If
        End If
      End If
    Next
    Select Case sFound
      Case 0
        curObjIdx = 0
        bFound = -1
      Case 1
        curObjIdx = listFound(0)
        bFound = listFound(0)
      Case Else
        ' On screen an item is at its position times gDispRate less the scroll (as in setOjbect).
        moveList.Top = showObj(listFound(0)).top * gDispRate - curPlusY + 20
        moveList.Left = showObj(listFound(0)).left * gDispRate - curPlusX + 30
        ' If the list would run past the panel's bottom or right edge it is moved above or to the
        ' left of the item instead.
        If moveList.Top > mainPanel.Height - moveList.Height Then
          moveList.Top = moveList.Top - moveList.Height - 50
        End If
        If moveList.Left > mainPanel.Width - moveList.Width Then
          moveList.Left = moveList.Left - moveList.Width - 50
        End If
        moveList.Items.Clear()
        For i = 0 To sFound - 1
          moveList.Items.Add(Format(listFound(i), "") & "-" & showObj(listFound(i)).desc)
        Next
        moveList.Visible = True
        moveList.Enabled = True
        bFound = -1
    End Select

    Return bFound
  End Function
  ''' <summary>
  ''' Shared by the frame and its eight handles. The drag mode is the number after the first four
  ''' characters of the sender's name, so Mark1 to mark8 give 1 to 8 and any other result becomes 9
  ''' (move). On Error Resume Next covers the late-bound Name read.
  ''' </summary>
  Private Sub Mark1_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown, Mark1.MouseDown, mark2.MouseDown, mark3.MouseDown, mark4.MouseDown, mark5.MouseDown, mark6.MouseDown, mark7.MouseDown, mark8.MouseDown
    On Error Resume Next
    Dim w1 As Object = sender


    chgSize = Val(Mid(w1.Name, 5))
    chgSizeCnt = 0
    If chgSize >= 1 AndAlso chgSize <= 8 Then

    Else
      chgSize = 9
    End If
    ' Press point in the sender's own coordinates and the frame size at the press.
    prvX = e.X
    prvY = e.Y
    prvWidth = Width
    prvHeight = Height
  End Sub
  ''' <summary>
  ''' Applies the drag only while a mode is set, between mouse down and mouse up. Most handle modes
  ''' add e.X or e.Y, measured inside the dragged handle, straight to the edge; modes 5, 6 and 9 use
  ''' the offset from the press point, and because the frame moves by that offset the grabbed point
  ''' stays under the cursor.
  ''' </summary>
  Private Sub Mark1_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove, Mark1.MouseMove, mark2.MouseMove, mark3.MouseMove, mark4.MouseMove, mark5.MouseMove, mark6.MouseMove, mark7.MouseMove, mark8.MouseMove
    If chgSize > 0 Then

      curX = e.X - prvX
      curY = e.Y - prvY

      If curX <> 0 OrElse curY <> 0 Then

        Select Case chgSize
          Case 1
            Top = Top + e.Y
            Left = Left + e.X
            Width = Width - e.X
            Height = Height - e.Y
          Case 2
            Left = Left + e.X
            Width = Width - e.X
          Case 3
            Left = Left + e.X
            Width = Width - e.X
            Height = Height + e.Y
          Case 4
            Top = Top + e.Y
            Height = Height - e.Y
          Case 5
            Height = Height + curY
          Case 6
            Top = Top + curY
            Width = Width + curX
            Height = Height - curY
          Case 7
            Width = Width + e.X
          Case 8
            Width = Width + e.X
            Height = Height + e.Y
          Case 9
            ' Moving starts only once orgChgSize has been set by an earlier pass through this
            ' handler.
            If orgChgSize > 0 Then
              Top = Top + curY
              Left = Left + curX
              chgSizeCnt += 1
            End If
        End Select
        Select Case chgSize
          Case 1 To 8
            chgSizeCnt += 1
        End Select
        ' chgSize is zeroed while the handles are repositioned, so a mouse-move raised while they
        ' shift returns at the check at the top; afterwards it is restored.
        orgChgSize = chgSize
        chgSize = 0
        changeMarkPos(9)
        chgSize = orgChgSize
        ' changeMarkPos only enforces the smaller handle minimums; this keeps the frame at least
        ' one record unit in each direction.
        If Height <= DotUnit Then
          Height = DotUnit
        End If
        If Width <= DotUnit Then
          Width = DotUnit
        End If

        moveMsg.Top = Top + Height + 5
        moveMsg.Left = Left
        ' The guide labels follow the corner picked by getLineMark, one pixel outside the frame.
        Select Case getLineMark()
          Case 1, 0
            xLine.Top = Top - 1
            yLine.Left = Left - 1
          Case 2
            xLine.Top = Top + Height - 1
            yLine.Left = Left - 1
          Case 3
            xLine.Top = Top - 1
            yLine.Left = Left + Width - 1
          Case 4
            xLine.Top = Top + Height - 1
            yLine.Left = Left + Width - 1
        End Select
        ' Position shown in record units: with Top 40, curPlusY 0 and DotUnit 8 the row value is
        ' 5.
        moveMsg.Text = "位置: " & Format((Top + curPlusY) / DotUnit, "#.#") & " - " & Format((Left + curPlusX) / DotUnit, "#.#")
      End If
    End If

  End Sub
  ''' <summary>
  ''' Ends the drag and commits the frame through unsetObject, which also hides it.
  ''' </summary>
  Private Sub Mark1_MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp, Mark1.MouseUp, mark2.MouseUp, mark3.MouseUp, mark4.MouseUp, mark5.MouseUp, mark6.MouseUp, mark7.MouseUp, mark8.MouseUp
    chgSize = 0
    Call unsetObject()
  End Sub

  ''' <summary>
  ''' Enforces a minimum frame of objSize wide and objSizeS high, then lays out the eight handles: 1
  ''' to 3 down the left edge, 4 and 5 at top and bottom middle, 6 to 8 down the right edge,
  ''' matching the resize modes in the mouse-move handler. With Height 40, mark2.Top is 20-3 = 17
  ''' and mark3.Top is 40-6+1 = 35. Kind 0 also clears curHeightPlus and shows handles 4 to 8; kind
  ''' 9 only repositions.
  ''' </summary>
  Public Sub changeMarkPos(ByVal lKind As Integer)
    Dim lEnable As Integer
    Dim lHeight As Integer

    If Height < objSizeS Then
      Height = objSizeS
    End If
    If Width < objSize Then
      Width = objSize

    End If
    curWidth = Width
    curHeight = Height
    If lKind = 0 Then
      curHeightPlus = 0
    End If
    lHeight = Height

    Mark1.Top = 0
    Mark1.Left = -1
    mark2.Top = lHeight / 2 - objSizeS
    mark2.Left = -1
    mark3.Top = lHeight - objSize + 1
    mark3.Left = -1

    mark4.Top = -1
    mark4.Left = curWidth / 2 - objSizeS
    mark5.Top = lHeight - objSize + 1
    mark5.Left = curWidth / 2 - objSizeS
    mark6.Top = -1
    mark6.Left = curWidth - objSize + 1
    mark7.Top = lHeight / 2 - objSizeS
    mark7.Left = curWidth - objSize + 1
    mark8.Top = lHeight - objSize + 1
    mark8.Left = curWidth - objSize + 1
    If lKind < 9 Then

      Select Case lKind
        Case 0 '放大時顯示

          lEnable = True

          Mark1.Width = objSize
          mark2.Width = objSize
          mark3.Width = objSize
          mark4.Visible = lEnable
          mark5.Visible = lEnable
          mark6.Visible = lEnable
          mark7.Visible = lEnable
          mark8.Visible = lEnable
          mark4.Enabled = lEnable
          mark5.Enabled = lEnable
          mark6.Enabled = lEnable
          mark7.Enabled = lEnable
          mark8.Enabled = lEnable
      End Select
    End If


  End Sub
  ''' <summary>
  ''' Converts the frame back to stored pixels (Left 50, curPlusX 30, gDispRate 2 gives left 40),
  ''' keeps the height at least DotUnit, copies the text box into format and writes the record.
  ''' curIdx is cleared before paintData because paintData calls back into this method, and that
  ''' second call should only hide the frame. The frame and message are hidden on every call.
  ''' </summary>
  Public Overridable Sub unsetObject()
    On Error Resume Next
    If curIdx > 0 Then
      With showObj(curIdx)
        .left = (Left + curPlusX) / gDispRate
        .top = (Top + curPlusY) / gDispRate
        .width = Width / gDispRate
        If Height - curHeightPlus < DotUnit Then
          .height = DotUnit
        Else
          .height = (Height - curHeightPlus) / gDispRate
        End If
        .format = moveText.Text
      End With

      Call setObjToFld(curIdx)
      curIdx = 0
      Call paintData()
    End If
    Visible = False
    moveMsg.Visible = False
  End Sub
  ''' <summary>
  ''' Copies the live guide positions into the second pair of guides, leaving a fixed reference at
  ''' the current corner.
  ''' </summary>
  Public Sub setBaseLine()
    xLine2.Top = xLine.Top
    xLine2.Left = xLine.Left
    yLine2.Top = yLine.Top
    yLine2.Left = yLine.Left

  End Sub
  ''' <summary>
  ''' Places the frame over item lIdx by the inverse of unsetObject's mapping and makes it the item
  ''' to be committed later. The control stays disabled during setup, and curIdx is assigned only
  ''' after the frame is fully positioned.
  ''' </summary>
  Public Overridable Sub setOjbect(ByVal lIdx As Integer)
    On Error Resume Next
    Enabled = False
    focusIdx = lIdx
    Left = showObj(lIdx).left * gDispRate - curPlusX
    Top = showObj(lIdx).top * gDispRate - curPlusY
    Width = showObj(lIdx).width * gDispRate
    Height = showObj(lIdx).height * gDispRate


    moveMsg.Text = Format((showObj(lIdx).top) / DotUnit, "#.#") & "-" & Format((showObj(lIdx).left) / DotUnit, "#.#") & ":" & showObj(lIdx).desc
    moveText.Text = showObj(lIdx).format
    Visible = True
    moveMsg.Visible = True
    moveMsg.Top = Top + Height + 3
    moveMsg.Left = Left

    Call changeMarkPos(0)
    If moveList.Visible Then
      moveList.Visible = False
      moveList.Enabled = False
    End If
    moveText.Enabled = False
    moveText.Visible = False
    Select Case showObj(lIdx).attr
      Case 1 '線
        ' A line dimension of one pixel or less is left unscaled, so a thin line keeps its
        ' thickness at any zoom.
        If showObj(lIdx).width <= 1.0F Then
          Width = showObj(lIdx).width
        Else
          Width = showObj(lIdx).width * gDispRate
        End If
        If showObj(lIdx).height <= 1.0F Then
          Height = showObj(lIdx).height
        Else
          Height = showObj(lIdx).height * gDispRate
        End If
      Case 3
        ' For a constant, the text box covers the frame and is shown only when editText turned it
        ' on.
        moveText.Enabled = chgTextMk
        moveText.Visible = chgTextMk
        moveText.Top = 0
        moveText.Left = 0
        moveText.Width = Width
        moveText.Height = Height - curHeightPlus

    End Select

    ' Here the guides sit on the frame edge itself, without the one-pixel offset used while
    ' dragging.
    Select Case getLineMark()
      Case 1, 0
        xLine.Top = Top
        yLine.Left = Left
      Case 2
        xLine.Top = Top + Height
        yLine.Left = Left
      Case 3
        xLine.Top = Top
        yLine.Left = Left + Width
      Case 4
        xLine.Top = Top + Height
        yLine.Left = Left + Width
    End Select
    curIdx = lIdx
    Enabled = True
  End Sub
  ''' <summary>
  ''' Loads item lIdx from its record. It builds desc from the kind, the index, a from/to range when
  ''' validt is positive, and the name or format, and converts record units to pixels, e.g. top 2.5
  ''' with DotUnit 8 gives 20. p refers to the same object as showObj(lIdx), so setting its members
  ''' updates the array; clearing p only drops the local reference.
  ''' </summary>
  Public Sub setFldToObj(ByVal lIdx As Integer)
    Dim fld As subCom.TypeFld
    Dim lLeft As Single, lTop As Single
    Dim lWidth As Single, lHeight As Single
    Dim p As typeMoveObj

    p = showObj(lIdx)
    Select Case p.attr
      Case 2
        fld = subCom.pgmFld(showObj(lIdx).idx)
        p.desc = "欄位:" & Format(showObj(lIdx).idx, "")
        If Val(fld.validt) > 0 Then
          p.desc &= "(" & Format(fld.validf, "") & " 至 " & Format(fld.validt, "") & ")"
        End If
        p.desc &= fld.fldName
      Case 3
        fld = subCom.pgmCst(showObj(lIdx).idx)
        p.desc = "定字:" & Format(showObj(lIdx).idx, "")
        If Val(fld.validt) > 0 Then
          p.desc &= "(" & Format(fld.validf, "") & " 至 " & Format(fld.validt, "") & ")"
        End If
        p.desc &= fld.format
        p.format = fld.format
      Case 1 '線條
        fld = subCom.pgmLin(showObj(lIdx).idx)
        p.desc = "線條:" & Format(showObj(lIdx).idx, "")
      Case 4
        fld = subCom.pgmShp(showObj(lIdx).idx)
        p.desc = "區間:" & Format(showObj(lIdx).idx, "")
      Case 6
        sspIdx = lIdx
        fld = subCom.pgmSsp
        p.desc = "表格:" & Format(showObj(lIdx).idx, "")
      Case Else
        fld = New subCom.TypeFld
    End Select
    lTop = fld.top * DotUnit
    lLeft = fld.left * DotUnit
    lWidth = fld.width * DotUnit
    lHeight = fld.height * DotUnit

    p.enable = fld.enable

    p.top = lTop
    p.left = lLeft
    p.orgTop = lTop
    p.orgLeft = lLeft
    p.height = lHeight
    p.width = lWidth
    p = Nothing
  End Sub
  ''' <summary>
  ''' Writes item lIdx back into its record fields in record units, rounded to three decimals. With
  ''' a snap step above 1, each of x, y, width and height may differ from the record's old value
  ''' only by whole steps, and the remainder is dropped toward the old value. Example: step 4,
  ''' record left 5 (40 pixels), x 47: the change of 7 loses 7 Mod 4 = 3, so x becomes 44 and left
  ''' 5.5; x 33 gains 3 to 36, giving left 4.5.
  ''' </summary>
  Public Sub setObjToFld(ByVal lIdx As Integer)
    Dim fld As subCom.TypeFld
    Dim x As Double, y As Double
    Dim l As Double, h As Double
    Dim lDif As Double


    curObjIdx = lIdx
    Select Case showObj(lIdx).attr
      Case 2
        fld = subCom.pgmFld(showObj(lIdx).idx)
      Case 3
        fld = subCom.pgmCst(showObj(lIdx).idx)
      Case 1 '線條
        fld = subCom.pgmLin(showObj(lIdx).idx)
      Case 4
        fld = subCom.pgmShp(showObj(lIdx).idx)
      Case 6
        fld = subCom.pgmSsp
        sspIdx = lIdx
      Case Else
        fld = New subCom.TypeFld
    End Select

    x = showObj(lIdx).left
    y = showObj(lIdx).top
    l = showObj(lIdx).width
    h = showObj(lIdx).height
    If AlignTag2 > 1 Then
      lDif = x - fld.left * DotUnit
      If lDif < 0 Then
        x = x + Abs(lDif) Mod AlignTag2
      Else
        x = x - lDif Mod AlignTag2
      End If
      lDif = y - fld.top * DotUnit
      If lDif < 0 Then
        y = y + Abs(lDif) Mod AlignTag2
      Else
        y = y - lDif Mod AlignTag2
      End If
      lDif = l - fld.width * DotUnit
      If lDif < 0 Then
        l = l + Abs(lDif) Mod AlignTag2
      Else
        l = l - lDif Mod AlignTag2
      End If
      lDif = h - fld.height * DotUnit
      If lDif < 0 Then
        h = h + Abs(lDif) Mod AlignTag2
      Else
        h = h - lDif Mod AlignTag2
      End If
    End If
    fld.left = Round(x / DotUnit, 3)
    fld.top = Round(y / DotUnit, 3)
    fld.width = Round(l / DotUnit, 3)
    fld.height = Round(h / DotUnit, 3)
    fld.enable = showObj(lIdx).enable

    Select Case showObj(lIdx).attr
      Case 1 '線
        ' Line dimensions of 1.6 units or less become exactly 1, which paintData draws as a purely
        ' vertical or horizontal line.
        If fld.width <= 1.6 Then
          fld.width = 1
        End If
        If fld.height <= 1.6 Then
          fld.height = 1
        End If
      Case 3
        fld.format = showObj(lIdx).format

    End Select

  End Sub
  ''' <summary>
  ''' Commits any framed item, then repaints the panel.
  ''' </summary>
  Public Sub paintData()
    Call unsetObject()
    mainPanel.Refresh()
  End Sub
  ''' <summary>
  ''' Caption mode set by setLineMark.
  ''' </summary>
  Public showFldName As Integer = 0
  ''' <summary>
  ''' showObj index of the grid item, updated whenever one is loaded, saved or drawn.
  ''' </summary>
  Public sspIdx As Integer = 0
  ''' <summary>
  ''' Nonzero lets setOjbect show the text box for constants.
  ''' </summary>
  Public chgTextMk As Integer = 0
  ''' <summary>
  ''' Panel paint routine: it syncs the scroll offsets from the scroll bars, then draws each item by
  ''' kind at record units times lDotUnit minus the offset, with the item in curObjIdx in red.
  ''' Example: left 5, DotUnit 8, gDispRate 1.5 gives x = 60 - curPlusX.
  ''' </summary>
  Public Sub paintData(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs)
    Dim i As Integer, j As Integer
    Dim ly As Single, lx As Single
    Dim lx2 As Single, ly2 As Single
    Dim lWidth As Single, lHeight As Single
    Dim sldBrs As New SolidBrush(Color.Black)
    Dim lRect As Rectangle
    Dim lStrFmtx As New StringFormat(StringFormatFlags.NoClip)
    Dim lPenx As New Pen(Color.Black, 1)
    Dim lFntName As String
    Dim lFnt As System.Drawing.Font
    Dim fnum As Integer

    Dim navl As Integer

    Dim fld As subCom.TypeFld
    Dim RowNum As Integer
    Dim MoveTop As Single
    Dim lShow As String

    Dim TopMaxLen As Single
    Dim lClass As Integer

    lFntName = common.sDefFontName
    Dim lDotUnit As Double = DotUnit * gDispRate

    If curPlusX <> mainHScroll.Value Then
      curPlusX = mainHScroll.Value
      curPlusXT = curPlusX / DotUnit
    End If
    If curPlusY <> mainVScroll.Value Then
      curPlusY = mainVScroll.Value
      curPlusYT = curPlusY / DotUnit
    End If
    grp = e.Graphics

    ' Constants are drawn through gprt, so it is bound to this Graphics for the whole pass and
    ' released after the loop.
    gprt.setGraphic(grp)
    For i = 1 To showCnt
      Select Case showObj(i).attr
        Case 2 'Fld
          fld = subCom.pgmFld(showObj(i).idx)
          fld.showIdx = i
          If fld.enable Then
            sldBrs = New SolidBrush(sysPrint.getColor(fld.fColor))
            ' A '*' anywhere in the format draws the field in blue and bold.
            If InStr(fld.format, "*") > 0 Then
              sldBrs = New SolidBrush(Color.Blue)
            End If
            If curObjIdx = i Then
              sldBrs = New SolidBrush(Color.Red)

            End If

            fnum = 0
            If fld.fontUnderline > 0 Then
              fnum = fnum + FontStyle.Underline
            End If
            If fld.fontItalic > 0 Then
              fnum = fnum + FontStyle.Italic
            End If
            If fld.fontBold > 0 OrElse InStr(fld.format, "*") > 0 Then
              fnum = fnum + FontStyle.Bold
            End If
            ' The font family passed to setFontNamePlus depends on the alignment class derived
            ' from the format.
            lClass = sysPrint.getDefAlignment(fld.format)
            If lClass = 2 Then
              lFntName = common.setFontNamePlus("9", fld.fontName, navl)
            Else
              lFntName = common.setFontNamePlus("金諄", fld.fontName, navl)
            End If

            ' A size of 0 or less becomes 10 times gDispRate and is then scaled by gDispRate again
            ' on the next line.
            If fld.fontSize <= 0 Then
              fld.fontSize = 10 * gDispRate
            End If
            lFnt = New Font(lFntName, fld.fontSize * gDispRate, CType(fnum, FontStyle))

            If fld.width > 0 AndAlso fld.height > 0 Then
              lx = fld.left * lDotUnit - curPlusX
              ly = fld.top * lDotUnit - curPlusY
              lWidth = fld.width * lDotUnit
              lHeight = fld.height * lDotUnit
              ' The text box is one DotUnit wider than the field itself.
              lRect = New System.Drawing.Rectangle(New Point(lx, ly), New Size(lWidth + DotUnit, lHeight))
              lShow = fld.format
              ' Caption modes for a name like A：B: mode 1 shows A：B, mode 2 shows A and mode 3
              ' shows B.
              If Len(fld.fldName) > 0 AndAlso showFldName > 0 Then
                lShow = fld.fldName
                Select Case showFldName
                  Case 2
                    If InStr(fld.fldName, "：") > 0 Then
                      lShow = Mid(fld.fldName, 1, InStr(fld.fldName, "：") - 1)
                    End If
                  Case 3
                    If InStr(fld.fldName, "：") > 0 Then
                      lShow = Mid(fld.fldName, InStr(fld.fldName, "：") + 1)
                    End If
                End Select

              End If
              grp.DrawString(lShow, lFnt, sldBrs, lRect, lStrFmtx)
            End If
          End If
        Case 3 'cst
          fld = subCom.pgmCst(showObj(i).idx)
          fld.showIdx = i
          If fld.enable Then
            lFntName = fld.fontName
            If curObjIdx = i Then
              ' Constants pass positions in record units with the offsets in record units
              ' (curPlusXT); the selected one uses colour code 12.0 instead of its own.
              gprt.setPrintTextPlus(fld.format, fld.zeroMk, fld.left * gDispRate - curPlusXT, fld.top * gDispRate - curPlusYT, fld.width * gDispRate, fld.height * gDispRate, lFntName, fld.fontSize * gDispRate, fld.fontBold, fld.fontUnderline, fld.fontItalic, 12.0)
            Else
              gprt.setPrintTextPlus(fld.format, fld.zeroMk, fld.left * gDispRate - curPlusXT, fld.top * gDispRate - curPlusYT, fld.width * gDispRate, fld.height * gDispRate, lFntName, fld.fontSize * gDispRate, fld.fontBold, fld.fontUnderline, fld.fontItalic, fld.fColor)
            End If
          End If
        Case 1 'LIN
          fld = subCom.pgmLin(showObj(i).idx)
          fld.showIdx = i
          If fld.enable Then
            ' A line runs from left to left+width-1 and from top+1 to top+height; a span of
            ' DotUnit or less on one axis collapses, so width 1 gives a vertical line and height 1
            ' a horizontal one.
            lx = fld.left * lDotUnit - curPlusX
            ly = (fld.top + 1) * lDotUnit - curPlusY
            lx2 = (fld.left + fld.width - 1) * lDotUnit - curPlusX
            ly2 = (fld.top + fld.height) * lDotUnit - curPlusY
            If lx2 - lx <= DotUnit Then
              lx2 = lx
            End If
            If ly2 - ly <= DotUnit Then
              ly2 = ly
            End If
            lPenx.Color = sysPrint.getColor(fld.fColor)
            ' Pen width is the number held in fontName times gLineDefRt and the zoom, never below
            ' 1.
            lPenx.Width = Val(fld.fontName) * sysPrint.gLineDefRt * gDispRate
            If curObjIdx = i Then
              lPenx.Color = Color.Red
            End If
            If lPenx.Width < 1 Then
              lPenx.Width = 1
            End If
            grp.DrawLine(lPenx, lx, ly, lx2, ly2)
          End If
        Case 4 'SHP
          fld = subCom.pgmShp(showObj(i).idx)
          fld.showIdx = i
          If fld.enable Then
            lx = (fld.left) * lDotUnit - curPlusX
            ly = (fld.top) * lDotUnit - curPlusY
            lx2 = (fld.width) * lDotUnit
            ly2 = (fld.height) * lDotUnit

            ' Shapes are outlined in colour code 7, or red when selected.
            lPenx.Color = sysPrint.getColor(7)
            lPenx.Width = Val(fld.fontName) * sysPrint.gLineDefRt * gDispRate
            If curObjIdx = i Then
              lPenx.Color = Color.Red
            End If
            If lPenx.Width < 1 Then
              lPenx.Width = 1
            End If
            grp.DrawRectangle(lPenx, lx, ly, lx2, ly2)
          End If
        Case 6 'sSP
          fld = subCom.pgmSsp
          fld.showIdx = i
          sspIdx = i
          If fld.enable Then
            Dim k As Integer
            Dim lLeft As Single, leftTop As Single
            Dim maxTitleLen As Single = 0
            Dim rowLine As Integer = 1

            ' The grid frame is drawn 15 scaled pixels taller than the record height.
            lx = fld.left * lDotUnit - curPlusX
            ly = fld.top * lDotUnit - curPlusY
            lx2 = fld.width * lDotUnit
            ly2 = fld.height * lDotUnit + 15 * gDispRate
            lPenx.Color = sysPrint.getColor(0)
            lPenx.Width = 3 * sysPrint.gLineDefRt * gDispRate
            grp.DrawRectangle(lPenx, lx, ly, lx2, ly2)

            lPenx.Width = 0.5
            lPenx.Color = sysPrint.getColor(5)
            sldBrs = New SolidBrush(sysPrint.getColor(fld.fColor))

            fnum = 0
            If fld.fontUnderline > 0 Then
              fnum = fnum + FontStyle.Underline
            End If
            If fld.fontItalic > 0 Then
              fnum = fnum + FontStyle.Italic
            End If
            If fld.fontBold > 0 Then
              fnum = fnum + FontStyle.Bold
            End If
            lFntName = common.setFontNamePlus("年月", fld.fontName, navl)
            If fld.fontSize <= 0 Then
              fld.fontSize = 10
            End If

            lFnt = New Font(lFntName, fld.fontSize * gDispRate, CType(fnum, FontStyle))
            ' titleLen is the number of characters per wrapped header line: half the format length
            ' plus one, at least 3.
            Dim titleLen As Integer = Len(fld.format) / 2 + 1
            If titleLen < 3 Then titleLen = 3

            If sspGrid.RowCount <= 0 Then
              sspGrid.RowCount = 1
            End If
            Dim prtx As String, prtStr As String
            ' rowLine becomes the header line count: 1 plus the wrapped-line counts of header
            ' cells 1 onward, divided by that cell count, with a fraction of .4 or more rounded
            ' up. Example: titleLen 3, cells of 4 and 7 characters: 1+2+3 = 6, 6/2+0.6 = 3.6, so 3
            ' lines.
            For j = 1 To sspGrid.ColumnCount - 1
              rowLine = rowLine + (Int((Len(sspGrid.Rows(0).Cells(j).Value) + 1) / titleLen) + 1)
            Next
            If sspGrid.ColumnCount > 1 Then
              rowLine = Int(rowLine / (sspGrid.ColumnCount - 1) + 0.6)
            End If
            '每一行資料只能印一行
            '左為標題 右為內容
            MoveTop = ly
            ' Column 0 of each row is drawn down the left, stopping before a row would pass the
            ' frame bottom; row 0 gets rowLine-1 extra row heights for the wrapped header, and a
            ' rule is drawn under each row.
            For RowNum = 0 To sspGrid.RowCount - 1
              lLeft = lx
              With sspGrid.Rows(RowNum)
                lHeight = .Height + 3
                If MoveTop + lHeight > ly + ly2 Then
                  Exit For
                End If


                TopMaxLen = sspGrid.Columns(0).Width


                lRect.X = lLeft
                lRect.Y = MoveTop


                lRect.Height = lHeight
                lRect.Width = TopMaxLen + 100
                grp.DrawString(CStr(.Cells(0).Value), lFnt, sldBrs, lRect, lStrFmtx)
                If Len(.Cells(0).Value) > maxTitleLen Then
                  maxTitleLen = Len(.Cells(0).Value)
                End If

                MoveTop = MoveTop + .Height + 5
                If RowNum = 0 Then
                  MoveTop = MoveTop + (rowLine - 1) * (.Height + 5)
                End If
                grp.DrawLine(lPenx, lx, MoveTop, lx + lx2, MoveTop)
              End With

            Next RowNum
            lLeft = lx
            TopMaxLen = sspGrid.Columns(0).Width
            ' Column widths are maxTitleLen*2 for column 0 and titleLen*2 for the rest, with any
            ' value over 30 replaced by 20, then multiplied by DotUnit; drawing stops at the first
            ' column that would overflow the frame.
            For j = 0 To sspGrid.ColumnCount - 1
              If j = 0 Then
                TopMaxLen = maxTitleLen * 2
              Else
                TopMaxLen = titleLen * 2
              End If
              If TopMaxLen > 30 Then
                TopMaxLen = 20
              End If
              TopMaxLen = TopMaxLen * DotUnit
              If lLeft + TopMaxLen > lx + lx2 Then Exit For
              leftTop = ly + 3
              prtx = CStr(sspGrid.Rows(0).Cells(j).Value)
              prtx = prtx & " "
              ' Row 0's cell text plus a trailing space is cut into titleLen-character pieces on
              ' up to rowLine lines.
              For k = 1 To rowLine
                If Len(prtx) <= (k - 1) * titleLen Then
                  Exit For
                End If
                prtStr = Mid(prtx, (k - 1) * titleLen + 1, titleLen)
                lRect.X = lLeft
                lRect.Y = leftTop
                lRect.Height = lHeight
                lRect.Width = TopMaxLen + 100
                grp.DrawString(prtStr, lFnt, sldBrs, lRect, lStrFmtx)
                leftTop += sspGrid.Rows(0).Height + 5
              Next
              ' A vertical rule follows each drawn column.
              lLeft += TopMaxLen + 3
              grp.DrawLine(lPenx, lLeft, ly, lLeft, ly + ly2)
              lLeft += 2
            Next j
          End If
      End Select
    Next

    gprt.unSetGraphic()
  End Sub

  ''' <summary>
  ''' Reloads every item from its record; curIdx is cleared first, so the frame is not written back
  ''' by a later unsetObject.
  ''' </summary>
  Public Sub resetShowObj()
    Dim i As Integer
    curIdx = 0
    For i = 1 To showCnt
      Call setFldToObj(i)
    Next
  End Sub
  ''' <summary>
  ''' Mode 5 picks a corner from the focused item: a field whose format starts with #, 0, (, + or -
  ''' uses the top-right corner (3), and anything else uses top-left (1). With no focused item, mode
  ''' 5 is returned unchanged, and the guide code in this class places no guide for it.
  ''' </summary>
  Public Function getLineMark() As Integer
    If lineMark = 5 AndAlso focusIdx <> 0 Then
      Select Case showObj(focusIdx).attr
        Case 3
          getLineMark = 1
        Case 2

          Select Case Mid(subCom.pgmFld(showObj(focusIdx).idx).format, 1, 1)
            Case "#", "0", "(", "+", "-"
              getLineMark = 3
            Case Else
              getLineMark = 1
          End Select
        Case 1 '線條
          getLineMark = 1
        Case 4
          getLineMark = 1
        Case Else
          getLineMark = 1
      End Select
    Else
      getLineMark = lineMark
    End If
  End Function
End Class
