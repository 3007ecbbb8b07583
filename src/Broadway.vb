' Draws text as a grid of round or square lights, five wide and seven high per character, and can
' scroll it sideways across a fixed number of character cells. Every property setter except
' ScrollInterval stores its value and calls Refresh. The Paint handler rebuilds the whole display
' from those settings each time: it clears the surface, paints every light unlit, then looks up
' each shown character in GetElementData and repaints its lit lights. Scrolling runs as a chain of
' one-shot worker threads: each sleeps, advances miCurrentPosition and hands a repaint back to the
' UI thread through Invoke. LogException, in its own module, appends details of any caught
' exception to a text file.
Imports System.Threading
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Text
''' <summary>
''' Paint reads the appearance settings through the public properties, so the clamping done in the
''' setters is what drawing sees. miCurrentPosition is the one field that both the UI thread and the
''' scroll thread touch.
''' </summary>
Public Class Broadway

#Region "Class Specific Variables Second!"
    ''' <summary>
    ''' Text to show. Paint works on a local copy, so uppercasing and scroll padding never change
    ''' what the Value property returns.
    ''' </summary>
    Private msValue As String = ""
    ''' <summary>
    ''' Number of character cells drawn, each five lights wide. The setter keeps it at 1 or more.
    ''' </summary>
    Private miCharactorCount As Short = 1
    ''' <summary>
    ''' Index into the padded text of the character shown in the leftmost cell. ScrollCountdown
    ''' advances it, ScrollBanner resets it to 0, and Paint reads it.
    ''' </summary>
    Private miCurrentPosition As Short = 0
    Private mbScrollText As Boolean = True
    ''' <summary>
    ''' Milliseconds the scroll thread sleeps before moving one character. Being a Short, it tops
    ''' out at 32767.
    ''' </summary>
    Private miScrollInterval As Short = 1000
    ''' <summary>
    ''' Pixel size of one light. A full cell adds the border ring on both sides, so with the
    ''' defaults a cell is 4 + 1 * 2 = 6 pixels each way.
    ''' </summary>
    Private miElementWidth As Short = 4
    Private miElementHeight As Short = 4
    ''' <summary>
    ''' Thickness of the ring drawn around each light, applied on both sides, so it counts twice in
    ''' the cell size.
    ''' </summary>
    Private miElementBorderWidth As Short = 1
    Private miElementBorderHeight As Short = 1
    ''' <summary>
    ''' Extra pixels added before each character block after the first, on top of the blocks' own
    ''' widths.
    ''' </summary>
    Private miWidthBetweenCharactors As Single = 0
    Private mbForceUppercase As Boolean = False
    ''' <summary>
    ''' Left at the enum's first member, Round, until the ElementShape property is set.
    ''' </summary>
    Private mbdsElementShape As BroadwayElementShape
    Private mcolElementForegroundColor As Color = Color.Red
    Private mcolElementBackgroundColor As Color = Color.Gray
    Private mcolElementBorderColor As Color = Color.DarkGray
    ''' <summary>
    ''' Offset in pixels from the control's left and top edges to the first cell.
    ''' </summary>
    Private miBorderWidth As Short = 0
#End Region

    ''' <summary>
    ''' The scroll thread that is sleeping or running, if any. Paint starts a new one only when this
    ''' is Nothing or the thread has finished.
    ''' </summary>
    Private mthrScroll As Thread

    Public Sub New()
        InitializeComponent()
    End Sub

#Region "Class Specific Enumerations Second!"
    ''' <summary>
    ''' Picks FillEllipse or FillRectangle for both the border ring and the light itself, in both
    ''' the unlit and the lit pass.
    ''' </summary>
    Public Enum BroadwayElementShape
        Round
        Square
    End Enum
#End Region

#Region "Class Specific Properties Third!"
    ''' <summary>
    ''' Each setter from here on, except ScrollInterval, ends with Refresh so the change shows at
    ''' once.
    ''' </summary>
    Public Property ForceUpperCase() As Boolean
        Get
            Return mbForceUppercase
        End Get
        Set(ByVal Value As Boolean)
            mbForceUppercase = Value
            Me.Refresh()
        End Set
    End Property
    Public Property ElementShape() As BroadwayElementShape
        Get
            Return mbdsElementShape
        End Get
        Set(ByVal Value As BroadwayElementShape)
            mbdsElementShape = Value
            Me.Refresh()
        End Set
    End Property
    ''' <summary>
    ''' Values below 1 are raised to 1, so a light always covers at least one pixel.
    ''' </summary>
    Public Property ElementWidth() As Short
        Get
            Return miElementWidth
        End Get
        Set(ByVal Value As Short)
            If Value < 1 Then Value = 1
            miElementWidth = Value
            Me.Refresh()
        End Set
    End Property
    Public Property ElementHeight() As Short
        Get
            Return miElementHeight
        End Get
        Set(ByVal Value As Short)
            If Value < 1 Then Value = 1
            miElementHeight = Value
            Me.Refresh()
        End Set
    End Property
    Public Property ElementForegroundColor() As Color
        Get
            Return mcolElementForegroundColor
        End Get
        Set(ByVal Value As Color)
            mcolElementForegroundColor = Value
            Me.Refresh()
        End Set
    End Property
    Public Property ElementBackgroundColor() As Color
        Get
            Return mcolElementBackgroundColor
        End Get
        Set(ByVal Value As Color)
            mcolElementBackgroundColor = Value
            Me.Refresh()
        End Set
    End Property
    ''' <summary>
    ''' Not clamped. The value is doubled in every cell-size calculation in Paint.
    ''' </summary>
    Public Property ElementBorderWidth() As Short
        Get
            Return miElementBorderWidth
        End Get
        Set(ByVal Value As Short)
            miElementBorderWidth = Value
            Me.Refresh()
        End Set
    End Property
    Public Property ElementBorderHeight() As Short
        Get
            Return miElementBorderHeight
        End Get
        Set(ByVal Value As Short)
            miElementBorderHeight = Value
            Me.Refresh()
        End Set
    End Property
    Public Property ElementBorderColor() As Color
        Get
            Return mcolElementBorderColor
        End Get
        Set(ByVal Value As Color)
            mcolElementBorderColor = Value
            Me.Refresh()
        End Set
    End Property
    ''' <summary>
    ''' Setting new text leaves miCurrentPosition where it is. With scrolling off, the position was
    ''' reset to 0 when ScrollBanner was set, so the text shows from its first character.
    ''' </summary>
    Public Property Value() As String
        Get
            Return msValue
        End Get
        Set(ByVal Value As String)
            msValue = Value
            Me.Refresh()
        End Set
    End Property
    ''' <summary>
    ''' Values below 1 become 1, so Paint's character loops always run at least once.
    ''' </summary>
    Public Property CharactorCount() As Short
        Get
            Return miCharactorCount
        End Get
        Set(ByVal Value As Short)
            If Value < 1 Then Value = 1
            miCharactorCount = Value
            Me.Refresh()
        End Set
    End Property
    ''' <summary>
    ''' Negative gaps are raised to 0.
    ''' </summary>
    Public Property WidthBetweenCharactors() As Single
        Get
            Return miWidthBetweenCharactors
        End Get
        Set(ByVal Value As Single)
            If Value < 0 Then Value = 0
            miWidthBetweenCharactors = Value
            Me.Refresh()
        End Set
    End Property
    ''' <summary>
    ''' Resets the position to 0 before refreshing. Turning scrolling on therefore starts from a
    ''' blank display, and the paint caused by Refresh starts the first scroll thread.
    ''' </summary>
    Public Property ScrollBanner() As Boolean
        Get
            Return mbScrollText
        End Get
        Set(ByVal Value As Boolean)
            miCurrentPosition = 0
            mbScrollText = Value
            Me.Refresh()
        End Set
    End Property
    ''' <summary>
    ''' A value below 1 turns scrolling off through ScrollBanner, which also resets the position and
    ''' repaints, but the value is still stored. This setter does not repaint by itself.
    ''' </summary>
    Public Property ScrollInterval() As Short
        Get
            Return miScrollInterval
        End Get
        Set(ByVal Value As Short)
            If Value < 1 Then Me.ScrollBanner = False
            miScrollInterval = Value
        End Set
    End Property
    ''' <summary>
    ''' Negative values become 0. The value offsets both the rows and the columns.
    ''' </summary>
    Public Property BorderWidth() As Short
        Get
            Return miBorderWidth
        End Get
        Set(ByVal Value As Short)
            If Value < 0 Then Value = 0
            miBorderWidth = Value
            Me.Refresh()
        End Set
    End Property
#End Region

#Region "Class Specific Methods Fourth!"

    ''' <summary>
    ''' Double buffering makes the clear-then-draw-every-light sequence in Paint reach the screen as
    ''' one finished frame, instead of flickering on each scroll step.
    ''' </summary>
    Private Sub Broadway_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        On Error Resume Next  'Q: Why did I have this error resume next?
        Me.DoubleBuffered = True
    End Sub

    ''' <summary>
    ''' Draws in two passes over the same grid. The first paints every light of every cell unlit.
    ''' The second repaints only the lit lights of the characters at the current position. Both
    ''' passes must compute identical cell positions so that lit lights land exactly on their unlit
    ''' counterparts.
    ''' </summary>
    Private Sub Broadway_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        Try
            Dim iCharactorCounter As Short, iColumn As Single
            Dim iRow, iRowTop As Single
            Dim sStartX, sValue As String
            ' One brush is reused for every fill, and its Color is switched before each shape.
            Dim oBrush As New SolidBrush(Me.ElementBackgroundColor)
            ' One rectangle is reused for every fill. X, Y, Width and Height are all set before
            ' each use, so its starting size does not matter.
            Dim oRectangle As New Rectangle(0, 0, Me.ElementWidth + (Me.ElementBorderWidth * 2), Me.ElementHeight + (Me.ElementBorderHeight * 2))

            sValue = Me.Value

            '#### Clear the Broadway Display Background ##########
            e.Graphics.Clear(Me.BackColor)

            '#### Create Background of the Empty Lights ##########
            For iCharactorCounter = 0 To Me.CharactorCount - 1
                ' Every character's rows start at BorderWidth from the top, so this is reset for
                ' each character.
                iRowTop = Me.BorderWidth
                For iRow = 0 To 6
                    ' Left edge of column 0 for character iCharactorCounter. Each character block
                    ' is five cells wide, plus one gap per earlier character. With defaults, a gap
                    ' of 3 and the second character, this is 1 + 6 * 5 * 1 + 3 * 1 + 0 = 34.
                    sStartX = Me.ElementBorderWidth + (Me.ElementWidth + (Me.ElementBorderWidth * 2)) * 5 * iCharactorCounter + IIf(iCharactorCounter = 0, 0, Me.WidthBetweenCharactors * iCharactorCounter) + Me.BorderWidth
                    For iColumn = 0 To 4
                        ' The full cell is painted in the border color first. The smaller light
                        ' drawn over it then leaves a ring of that color around the light.
                        oBrush.Color = Me.ElementBorderColor
                        oRectangle.X = sStartX
                        oRectangle.Y = CInt(iRowTop)
                        oRectangle.Width = Me.ElementWidth + (Me.ElementBorderWidth * 2)
                        oRectangle.Height = Me.ElementHeight + (Me.ElementBorderHeight * 2)
                        Select Case Me.ElementShape
                            Case BroadwayElementShape.Round
                                e.Graphics.FillEllipse(oBrush, oRectangle)
                            Case BroadwayElementShape.Square
                                e.Graphics.FillRectangle(oBrush, oRectangle)
                        End Select

                        ' Unlit lights take the background color. The lit pass below repeats the
                        ' same two shapes but uses the foreground color for the inner one.
                        oBrush.Color = Me.ElementBackgroundColor
                        ' The light sits ElementBorderWidth in from the left of its cell and
                        ' ElementBorderHeight below its top. With the defaults, row 0 is at 0 + 1
                        ' = 1 and row 3 is at 3 * 6 + 1 = 19.
                        oRectangle.X = CInt(sStartX + Me.ElementBorderWidth)
                        oRectangle.Y = CInt(iRowTop + Me.ElementBorderHeight)
                        oRectangle.Width = Me.ElementWidth
                        oRectangle.Height = Me.ElementHeight
                        Select Case Me.ElementShape
                            Case BroadwayElementShape.Round
                                e.Graphics.FillEllipse(oBrush, oRectangle)
                            Case BroadwayElementShape.Square
                                e.Graphics.FillRectangle(oBrush, oRectangle)
                        End Select
                        ' Move one full cell to the right, ring included, so neighbouring cells
                        ' touch without overlapping.
                        sStartX += Me.ElementWidth + (Me.ElementBorderWidth * 2)
                    Next
                    ' Move down one full cell height. Seven rows make one character block 7 * 6 =
                    ' 42 pixels tall with the defaults.
                    iRowTop += Me.ElementHeight + (Me.ElementBorderHeight * 2)
                Next
            Next

            ' Uppercasing happens before the lookup, so lowercase letters are drawn from the
            ' uppercase table entries.
            If Me.ForceUpperCase Then sValue = sValue.ToUpper

            '#### Pad Scrolling Banner with Spaces at Each End ##########
            If Me.ScrollBanner Then
                Dim sReplacement As String = ""
                ' Puts CharactorCount - 1 spaces before the text and CharactorCount spaces after
                ' it. With three cells and "AB", the result is "  AB   ". Position 0 shows "  A",
                ' so the text enters at the right edge. Position 3 shows "B  ", and position 4
                ' shows only spaces before ScrollCountdown wraps back to 0.
                sValue = sReplacement.PadRight(Me.CharactorCount - 1, " "c) & sValue & sReplacement.PadRight(Me.CharactorCount, " "c)
            End If


            ' Text made up only of spaces, including empty text padded for scrolling, skips the
            ' lit pass and leaves every light unlit.
            If sValue.Trim.Length > 0 Then
                Dim sLightCurrentlyLitPosition As String = ""
                Dim fLightIndex As Single = 0
                Dim cCurrentChar As Char
                oBrush.Color = Me.ElementForegroundColor
                For iCharactorCounter = 0 To Me.CharactorCount - 1
                    fLightIndex = 0
                    ' Cells past the end of the text stay unlit. This happens when scrolling is
                    ' off and Value is shorter than CharactorCount.
                    If Me.miCurrentPosition + iCharactorCounter < sValue.Length Then
                        cCurrentChar = CChar(sValue.Substring(miCurrentPosition + iCharactorCounter, 1))
                        sLightCurrentlyLitPosition = Me.GetElementData(cCurrentChar)
                        ' Spaces and characters with no table entry return an empty string, so
                        ' their cell keeps only the unlit lights.
                        If sLightCurrentlyLitPosition.Trim.Length > 0 Then
                            iRowTop = Me.BorderWidth
                            For iRow = 0 To 6
                                ' Must stay the same as the formula in the unlit pass. Otherwise
                                ' lit lights would be drawn off the grid of unlit ones.
                                sStartX = Me.ElementBorderWidth + (Me.ElementWidth + (Me.ElementBorderWidth * 2)) * 5 * iCharactorCounter + IIf(iCharactorCounter = 0, 0, Me.WidthBetweenCharactors * iCharactorCounter) + Me.BorderWidth
                                For iColumn = 0 To 4
                                    ' fLightIndex counts lights 0 to 34 row by row, so light = row
                                    ' * 5 + column. The search includes the leading space and
                                    ' trailing comma, so " 2," does not match inside " 12,". The
                                    ' double spaces in some table entries still match, because the
                                    ' space before the number is present.
                                    If sLightCurrentlyLitPosition.IndexOf(" " & fLightIndex.ToString & ",") > -1 Then
                                        ' Same ring-then-light drawing as the unlit pass, with the
                                        ' inner shape filled in the foreground color.
                                        oBrush.Color = Me.ElementBorderColor
                                        oRectangle.X = CInt(sStartX)
                                        oRectangle.Y = CInt(iRowTop)
                                        oRectangle.Width = Me.ElementWidth + (Me.ElementBorderWidth * 2)
                                        oRectangle.Height = Me.ElementHeight + (Me.ElementBorderHeight * 2)
                                        Select Case Me.ElementShape
                                            Case BroadwayElementShape.Round
                                                e.Graphics.FillEllipse(oBrush, oRectangle)
                                            Case BroadwayElementShape.Square
                                                e.Graphics.FillRectangle(oBrush, oRectangle)
                                        End Select

                                        oBrush.Color = Me.ElementForegroundColor
                                        oRectangle.X = CInt(sStartX + Me.ElementBorderWidth)
                                        oRectangle.Y = CInt(iRowTop + Me.ElementBorderHeight)
                                        oRectangle.Width = Me.ElementWidth
                                        oRectangle.Height = Me.ElementHeight
                                        Select Case Me.ElementShape
                                            Case BroadwayElementShape.Round
                                                e.Graphics.FillEllipse(oBrush, oRectangle)
                                            Case BroadwayElementShape.Square
                                                e.Graphics.FillRectangle(oBrush, oRectangle)
                                        End Select
                                    End If
                                    ' Advances for every cell, lit or not, so it stays equal to
                                    ' row * 5 + column for the search above.
                                    fLightIndex += 1
                                    sStartX += Me.ElementWidth + (Me.ElementBorderWidth * 2)
                                Next
                                iRowTop += Me.ElementHeight + (Me.ElementBorderHeight * 2)
                            Next
                        End If
                    End If
                Next
            End If
            ' The brush is released before the scroll thread starts. Nothing else in this method
            ' draws after this point.
            oBrush.Dispose()
            oBrush = Nothing

            ' A paint with scrolling on starts a thread unless one is already waiting. The thread
            ' waits ScrollInterval, moves one cell and repaints, and that repaint starts the next
            ' thread, which keeps the banner moving.
            If ScrollBanner AndAlso (mthrScroll Is Nothing OrElse Not mthrScroll.IsAlive) Then
                mthrScroll = New Thread(AddressOf ScrollCountdown)
                mthrScroll.Start()
            End If
        Catch ex As Exception
            ' An exception logs and abandons the rest of the paint, including the thread start
            ' above. Scrolling then resumes only on a later paint that completes.
            LogException(ex)
        Finally
            GC.Collect()
        End Try
    End Sub

    ''' <summary>
    ''' Returns the lit light indices for one character, numbered 0 to 34 across each row and then
    ''' down. Each number is written with a space before it and a comma after it. Paint's IndexOf
    ''' search depends on that exact format.
    ''' </summary>
    Private Function GetElementData(ByVal sChar As Char) As String
        Dim objStringData As String = ""
        Try
            Select Case sChar
                ' A space lights nothing, which is what the scroll padding relies on to blank
                ' cells.
                Case " "c
                    objStringData = ""
                Case "!"c
                    objStringData = " 2, 7, 12, 17, 22, 32, "
                Case """"c
                    objStringData = " 1, 3, 6, 8, 11, 13, "
                Case "#"c
                    objStringData = " 6, 8, 10, 11, 12, 13, 14, 16, 18, 20, 21, 22, 23, 24, 26, 28, "
                Case "$"c
                    objStringData = " 2, 6, 7, 8, 9, 10, 12, 16, 17, 18, 22, 24, 25, 26, 27, 28, 32, "
                Case "%"c
                    objStringData = " 1, 5, 7, 9, 11, 13, 17, 21, 23, 25, 27, 29, 33, "
                Case "&"c
                    objStringData = " 2, 6, 8, 12, 16, 17, 19, 20, 23, 25, 29, 31, 32, 33, "
                Case "'"c
                    objStringData = " 2, 7, 12, "
                Case "("c
                    objStringData = " 3, 7, 11, 16, 21, 27, 33, "
                Case ")"c
                    objStringData = " 1, 7, 13, 18, 23, 27, 31, "
                Case "*"c
                    objStringData = " 7, 10, 12, 14, 16, 17, 18, 20, 22, 24, 27, "
                Case ","c
                    objStringData = " 17, 18, 22, 23, 28, 32, "
                Case "-"c
                    objStringData = " 16, 17, 18, "
                Case "."c
                    objStringData = " 27, 28, 32, 33, "
                Case "/"c
                    objStringData = " 9, 13, 17, 21, 25, "
                Case "0"c
                    objStringData = " 1, 2, 3, 5, 9, 10, 13, 14, 15, 17, 19, 20, 21, 24, 25, 29, 31, 32, 33, "
                Case "1"c
                    objStringData = " 2,  6,  7,  12,  17,  22,  27,  31,  32,  33, "
                Case "2"c
                    objStringData = " 1,  2,  3,  5,  9,  14,  18,  22,  26,  30,  31,  32,  33,  34, "
                Case "3"c
                    objStringData = " 0,  1,  2,  3,  4,  8,  12,  18,  24,  25,  29,  31,  32,  33, "
                Case "4"c
                    objStringData = " 3,  7,  8,  11,  13,  15,  18,  20,  21,  22,  23,  24,  28,  33, "
                Case "5"c
                    objStringData = " 0,  1,  2,  3,  4,  5,  10,  11,  12,  13,  19,  24,  25,  29,  31,  32,  33, "
                Case "6"c
                    objStringData = " 2,  3,  6,  10, 15, 16, 17, 18, 20, 24, 25, 29, 31, 32, 33, "
                Case "7"c
                    objStringData = " 0, 1, 2, 3, 4, 9, 13, 17, 21, 26, 31, "
                Case "8"c
                    objStringData = " 1, 2, 3, 5, 9, 10, 14, 16, 17, 18, 20, 24, 25, 29, 31, 32, 33, "
                Case "9"c
                    objStringData = " 1, 2, 3, 5, 9, 10, 14, 16, 17, 18, 19, 24, 28, 31, 32, "
                Case ":"c
                    objStringData = " 7, 12, 22, 27, "
                Case ";"c
                    objStringData = " 7, 12, 22, 27, 31, "
                Case "<"c
                    objStringData = " 3,  7, 11, 15, 21, 27, 33, "
                Case "="c
                    objStringData = " 10, 11, 12, 13, 14, 20, 21, 22, 23, 24, "
                Case ">"c
                    objStringData = " 1, 7, 13, 19, 23, 27, 31, "
                Case "?"c
                    objStringData = " 1, 2, 3, 5, 9, 14, 18, 22, 32, "
                Case "@"c
                    objStringData = " 6, 7, 8, 10, 14, 16, 17, 18, 19, 20, 24, 26, 27, 28, 29, "
                Case "A"c
                    objStringData = " 1, 2, 3, 5, 9, 10, 14, 15, 16, 17, 18, 19, 20, 24, 25, 29, 30, 34, "
                Case "B"c
                    objStringData = " 0, 1, 2, 3, 5, 9, 10, 14, 15, 16, 17, 18, 20, 24, 25, 29, 30, 31, 32, 33, "
                Case "C"c
                    objStringData = " 1, 2, 3, 5, 9, 10, 15, 20, 25, 29, 31, 32, 33, "
                Case "D"c
                    objStringData = " 0, 1, 2, 3, 5, 9, 10, 14, 15, 19, 20, 24, 25, 29, 30, 31, 32, 33, "
                Case "E"c
                    objStringData = " 0, 1, 2, 3, 4, 5, 10, 15, 16, 17, 18, 20, 25, 30, 31, 32, 33, 34, "
                Case "F"c
                    objStringData = " 0, 1, 2, 3, 4, 5, 10, 15, 16, 17, 18, 20, 25, 30, "
                Case "G"c
                    objStringData = " 1, 2, 3, 5, 9, 10, 15, 20, 22, 23, 24, 25, 29, 31, 32, 33, 34, "
                Case "H"c
                    objStringData = " 0, 4, 5, 9, 10, 14, 15, 16, 17, 18, 19, 20, 24, 25, 29, 30, 34, "
                Case "I"c
                    objStringData = " 1, 2, 3, 7, 12, 17, 22, 27, 31, 32, 33, "
                Case "J"c
                    objStringData = " 2, 3, 4, 8, 13, 18, 23, 25, 28, 31, 32, "
                Case "K"c
                    objStringData = " 0, 4, 5, 8, 10, 12, 15, 16, 20, 22, 25, 28, 30, 34, "
                Case "L"c
                    objStringData = " 0, 5, 10, 15, 20, 25, 30, 31, 32, 33, 34, "
                Case "M"c
                    objStringData = " 0, 4, 5, 6, 8, 9, 10, 12, 14, 15, 19, 20, 24, 25, 29, 30, 34, "
                Case "N"c
                    objStringData = " 0, 4, 5, 9, 10, 11, 14, 15, 17, 19, 20, 23, 24, 25, 29, 30, 34, "
                Case "O"c
                    objStringData = " 1, 2, 3, 5, 9, 10, 14, 15, 19, 20, 24, 25, 29, 31, 32, 33, "
                Case "P"c
                    objStringData = " 0, 1, 2, 3, 5, 9, 10, 14, 15, 16, 17, 18, 20, 25, 30, "
                Case "Q"c
                    objStringData = " 0, 1, 2, 3, 5, 9, 10, 14, 15, 19, 20, 22, 24, 25, 28, 31, 32, 34, "
                Case "R"c
                    objStringData = " 0, 1, 2, 3, 5, 9, 10, 14, 15, 16, 17, 18, 20, 22, 25, 28, 30, 34, "
                Case "S"c
                    objStringData = " 1, 2, 3, 4, 5, 10, 16, 17, 18, 24, 29, 30, 31, 32, 33, "
                Case "T"c
                    objStringData = " 0, 1, 2, 3, 4, 7, 12, 17, 22, 27, 32, "
                Case "U"c
                    objStringData = " 0, 4, 5, 9, 10, 14, 15, 19, 20, 24, 25, 29, 31, 32, 33, "
                Case "V"c
                    objStringData = " 0, 4, 5, 9, 10, 14, 15, 19, 20, 24, 26, 28, 32, "
                Case "W"c
                    objStringData = " 0, 4, 5, 9, 10, 14, 15, 17, 19, 20, 22, 24, 25, 27, 29, 31, 33, "
                Case "X"c
                    objStringData = " 0, 4, 5, 9, 11, 13, 17, 21, 23, 25, 29, 30, 34, "
                Case "Y"c
                    objStringData = " 0, 4, 5, 9, 10, 14, 16, 18, 22, 27, 32, "
                Case "Z"c
                    objStringData = " 0, 1, 2, 3, 4, 9, 13, 17, 21, 25, 30, 31, 32, 33, 34, "
                Case "["c
                    objStringData = " 1, 2, 3, 6, 11, 16, 21, 26, 31, 32, 33, "
                Case "\"c
                    objStringData = " 5, 11, 17, 23, 29, "
                Case "]"c
                    objStringData = " 1, 2, 3, 8, 13, 18, 23, 28, 31, 32, 33, "
                Case "^"c
                    objStringData = " 2, 6, 8, 10, 14, "
                Case "_"c
                    objStringData = " 30, 31, 32, 33, 34, "

                    '#### Lowercase Characters ####
                Case "a"c
                    ' These lowercase entries are reached only when ForceUpperCase is off.
                    objStringData = " 11, 12, 13, 19, 21, 22, 23, 24, 25, 29, 31, 32, 33, 34, "
                Case "b"c
                    objStringData = " 0, 5, 10, 15, 16, 17, 18, 20, 24, 25, 29, 30, 31, 32, 33, "
                Case "c"c
                    objStringData = " 11, 12, 13, 15, 20, 25, 29, 31, 32, 33, "
                Case "d"c
                    objStringData = " 4, 9, 11, 12, 14, 15, 18, 19, 20, 24, 25, 29, 31, 32, 33, 34, "
                Case "e"c
                    objStringData = " 11, 12, 13, 15, 19, 20, 21, 22, 23, 25, 31, 32, 33, "
                Case "f"c
                    objStringData = " 11, 12, 13, 16, 21, 22, 26, 31, "
                Case "g"c
                    objStringData = " 12, 13, 14, 16, 19, 22, 23, 24, 29, 31, 32, 33, "
                Case "h"c
                    objStringData = " 5, 10, 15, 16, 17, 20, 23, 25, 28, 30, 33, "
                Case "i"c
                    objStringData = " 7, 16, 17, 22, 27, 31, 32, 33, "
                Case "j"c
                    objStringData = " 7, 17, 22, 25, 27, 30, 31, 32, "
                Case "k"c
                    objStringData = " 5, 10, 13, 15, 17, 20, 21, 25, 27, 30, 33, "
                Case "l"c
                    objStringData = " 6, 7, 12, 17, 22, 27, 31, 32, 33, "
                Case "m"c
                    objStringData = " 10, 11, 13, 15, 17, 19, 20, 22, 24, 25, 29, 30, 34, "
                Case "n"c
                    objStringData = " 10, 12, 13, 15, 16, 19, 20, 24, 25, 29, 30, 34, "
                Case "o"c
                    objStringData = " 11, 12, 13, 15, 19, 20, 24, 25, 29, 31, 32, 33, "
                Case "p"c
                    objStringData = " 10, 11, 12, 13, 15, 19, 20, 21, 22, 23, 25, 30, "
                Case "q"c
                    objStringData = " 11, 12, 13, 15, 18, 21, 22, 23, 28, 33, 34, "
                Case "r"c
                    objStringData = " 10, 12, 13, 15, 16, 19, 20, 25, 30, "
                Case "s"c
                    objStringData = " 11, 12, 13, 15, 21, 22, 23, 29, 30, 31, 32, 33, "
                Case "t"c
                    objStringData = " 7, 11, 12, 13, 17, 22, 27, 29, 32, 33, "
                Case "u"c
                    objStringData = " 10, 14, 15, 19, 20, 24, 25, 28, 29, 31, 32, 34, "
                Case "v"c
                    objStringData = " 10, 14, 15, 19, 20, 24, 26, 28, 32, "
                Case "w"c
                    objStringData = " 10, 14, 15, 19, 20, 22, 24, 25, 27, 29, 31, 33, "
                Case "x"c
                    objStringData = " 10, 14, 16, 18, 22, 26, 28, 30, 34, "
                Case "y"c
                    objStringData = " 10, 14, 15, 19, 21, 22, 23, 24, 29, 30, 31, 32, 33, "
                Case "z"c
                    objStringData = " 10, 11, 12, 13, 14, 18, 22, 26, 30, 31, 32, 33, 34, "
                Case "{"c
                    objStringData = " 2, 3, 6, 11, 15, 21, 26, 32, 33, "
                Case "|"c
                    objStringData = " 2, 7, 12, 17, 22, 27, 32, "
                Case "}"c
                    objStringData = " 1, 2, 8, 13, 19, 23, 28, 31, 32, "
                ' Any character not listed, such as a backtick, a tilde or anything outside this
                ' set, also returns an empty string and is drawn blank.
                Case Else
                    objStringData = ""
            End Select
        Catch ex As Exception
            '#### Log Error ##########
            LogException(ex)
        Finally
            ' Assigning the result in Finally means the caller always gets a string, empty if
            ' nothing matched.
            GetElementData = objStringData
        End Try
    End Function

    ''' <summary>
    ''' Runs on a worker thread for one scroll step. It sleeps, moves the window one character, then
    ''' has the UI thread repaint.
    ''' </summary>
    Private Sub ScrollCountdown()
        Try
            ' Reads ScrollInterval when the sleep begins, so a new interval applies from the next
            ' step.
            Thread.Sleep(Me.ScrollInterval)
            miCurrentPosition += 1
            ' Wraps on the unpadded length plus the cell count. For "AB" in three cells, positions
            ' run 0 to 4, and position 4 is the last one whose window, "   ", still lies inside
            ' the padded text.
            If miCurrentPosition >= Me.Value.Length + CharactorCount Then miCurrentPosition = 0
            ' When the control's handle does not exist yet, InvokeRequired is false, so no repaint
            ' is requested and the chain of threads stops until something else paints.
            If InvokeRequired Then
                ' Invoke waits until RefreshMe has finished on the UI thread, so this thread is
                ' still alive during that repaint. That is why RefreshMe clears mthrScroll first
                ' instead of relying on IsAlive.
                Invoke(New RefreshMeDelegate(AddressOf RefreshMe))
            End If
        Catch ex As Exception
            LogException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Matches RefreshMe's parameterless signature, so it can be passed to Invoke.
    ''' </summary>
    Private Delegate Sub RefreshMeDelegate()

    Private Sub RefreshMe()
        Try
            ' Runs for the scroll thread, whose step is done, so this repaint starts the next one.
            mthrScroll = Nothing
            Me.Refresh()
        Catch ex As Exception
            LogException(ex)
        End Try
    End Sub
#End Region
End Class

Module LogExFile
    ''' <summary>
    ''' Builds one entry from the exception's message, the application's product name, and a method
    ''' name and line number taken from the exception's stack trace. It then appends the entry to a
    ''' text file.
    ''' </summary>
    Public Sub LogException(ByVal exc As Exception)
        ' The empty Catch at the end swallows any failure while logging. Callers invoke this from
        ' their own Catch blocks and never receive a second exception from it.
        Try

            Dim sErrorMsg As String
            Dim sAppName As String
            Dim sProcName As String
            Dim sLineNum As String
            Dim stkTrace As System.Diagnostics.StackTrace
            Dim stkFrame As System.Diagnostics.StackFrame
            Dim mthdInfo As System.Reflection.MemberInfo
            Dim oLogWriter As System.IO.StreamWriter
            Dim iFrame As Short
            Dim sLogFileName As String

            'Pick up the original error text
            sErrorMsg = exc.Message & ".  Date: " & Now.ToString()

            'Get the application name
            sAppName = My.Application.Info.ProductName

            ' These stay empty when the trace has no frames or no usable information.
            sProcName = ""
            sLineNum = ""

            ' Create a stack trace from the exception,
            ' with source line information
            stkTrace = New System.Diagnostics.StackTrace(exc, True)

            'Build the name of the log file
            sLogFileName = Application.ExecutablePath & Application.ProductName & "ExceptionLog.txt"

            Dim sVersion As String = FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly().Location).ProductVersion

            ' Loop through the frames in the stack trace
            For iFrame = 0 To stkTrace.FrameCount - 1

                ' Get a StackFrame
                stkFrame = stkTrace.GetFrame(iFrame)
                ' Each later frame overwrites the earlier values. The method name therefore comes
                ' from the last frame in the trace, frame 0 never supplies it, and the line number
                ' comes from the last frame that has source file information.
                mthdInfo = stkFrame.GetMethod()

                ' Pick up the function name 
                If iFrame > 0 Then sProcName = mthdInfo.DeclaringType.Name & "." & mthdInfo.Name

                'If this property is set then we can read the line number
                If Not stkFrame.GetFileName() = "" Then sLineNum = stkFrame.GetFileLineNumber()
            Next

            ' Format an output string
            sErrorMsg = sErrorMsg & ".  Source: " & sProcName & ".  Line: " & sLineNum

            ' The log path is the executable's full path with ProductName and "ExceptionLog.txt"
            ' appended directly. The file therefore lands in the executable's folder, with a name
            ' that starts with the executable's file name. True opens it for appending and creates
            ' it if it does not exist.
            oLogWriter = New System.IO.StreamWriter(sLogFileName, True)

            ' Each call adds four lines, ending with a dashed separator followed by an extra blank
            ' line.
            With oLogWriter
                .WriteLine("App: " & sAppName)
                .WriteLine("Date: " & Now)
                .WriteLine("Info: " & sErrorMsg)
                .WriteLine("----------------------------------------" & vbCrLf)
                .Close()
                .Dispose()
            End With

            oLogWriter = Nothing
        Catch ex As Exception

        End Try
    End Sub
End Module
