''' <summary>
''' One test a job of the Broadway control, then the rules the jobs rest on. Each test paints the
''' control and reads the colour at the centre of chosen lights. Light n of a cell is row n \ 5,
''' column n Mod 5. With the defaults a light is 6 pixels square and a cell is 5 lights wide.
''' </summary>
Public Class BroadwayTests

    ' "T" lights 0 to 4 (the top row) and 7, 12, 17, 22, 27, 32 (the middle column).
    Private Const TopLeft As Integer = 0
    Private Const BelowTopLeft As Integer = 5

    <Fact()> _
    Public Sub ShowText()
        Dim oBitmap As Bitmap = Paint(NewBroadway("T", 2))
        Assert.Equal(Color.Red.ToArgb(), LightColor(oBitmap, 0, TopLeft))
        Assert.Equal(Color.Gray.ToArgb(), LightColor(oBitmap, 0, BelowTopLeft))
    End Sub

    <Fact()> _
    Public Sub DarkCells()
        ' A character not in the table, a space, and cells past the end of the text.
        Dim oBitmap As Bitmap = Paint(NewBroadway("~ T", 5))
        Assert.True(AllDark(oBitmap, 0))
        Assert.True(AllDark(oBitmap, 1))
        Assert.Equal(Color.Red.ToArgb(), LightColor(oBitmap, 2, TopLeft))
        Assert.True(AllDark(oBitmap, 3))
        Assert.True(AllDark(oBitmap, 4))
        ' Empty and all-space text.
        Assert.True(AllDark(Paint(NewBroadway("", 1)), 0))
        Assert.True(AllDark(Paint(NewBroadway("   ", 3)), 1))
    End Sub

    <Fact()> _
    Public Sub SizesKeptAtOne()
        ' A count below 1 still draws one cell.
        Dim oBroadway As Broadway.Broadway = NewBroadway("T", 0)
        Assert.Equal(Color.Red.ToArgb(), LightColor(Paint(oBroadway), 0, TopLeft))
        ' Lights of width and height below 1 are 1 pixel, 1 in from the cell at (1, 0).
        oBroadway.ElementShape = Broadway.Broadway.BroadwayElementShape.Square
        oBroadway.ElementWidth = 0
        oBroadway.ElementHeight = 0
        Assert.Equal(Color.Red.ToArgb(), Paint(oBroadway).GetPixel(2, 1).ToArgb())
    End Sub

    <Fact()> _
    Public Sub ScrollText()
        ' Padded to " T  ": position 0 shows " T", 1 "T ", 2 "  ", then it wraps to 0.
        Dim oForm As Form = ShowForm(NewBroadway("T", 2))
        Dim oBroadway As Broadway.Broadway = oForm.Controls(0)
        oBroadway.ScrollInterval = 100
        oBroadway.ScrollBanner = True
        Try
            Assert.True(WaitForScreen(oBroadway, 1, 0))
            Assert.True(WaitForScreen(oBroadway, 0, 1))
            Assert.True(WaitForScreen(oBroadway, 1, 0))
            ' A repaint of another cause, half a step in, starts no second scroll: from position
            ' 1 back to 0 still takes two whole steps.
            oBroadway.ScrollInterval = 1000
            Assert.True(WaitForScreen(oBroadway, 0, 1))
            Dim dtStep As DateTime = Now
            Threading.Thread.Sleep(500)
            oBroadway.Refresh()
            Assert.True(WaitForScreen(oBroadway, 1, 0))
            Assert.True(Now >= dtStep.AddMilliseconds(1750))
        Finally
            oForm.Close()
        End Try
    End Sub

    <Fact()> _
    Public Sub ScrollIntervalBelowOneStopsScrolling()
        Dim oBroadway As New Broadway.Broadway
        oBroadway.CharactorCount = 2
        oBroadway.Value = "T"
        oBroadway.ScrollInterval = 0
        ' Unpadded, "T" stands in cell 0.
        Assert.Equal(Color.Red.ToArgb(), LightColor(Paint(oBroadway), 0, TopLeft))
    End Sub

    <Fact()> _
    Public Sub StyleLights()
        ' A light is 4 + 2 * 3 pixels wide and 6 + 2 * 2 high. Cell c, column k starts at x = 3 +
        ' 5 + 60 * c + 10 * k, row r at y = 5 + 10 * r, its light 3 pixels in and 2 down. Each
        ' point below is 5 pixels into its cell.
        Dim oBroadway As Broadway.Broadway = NewBroadway("TT", 2)
        Dim oBitmap As Bitmap
        oBroadway.ElementShape = Broadway.Broadway.BroadwayElementShape.Square
        oBroadway.ElementWidth = 4
        oBroadway.ElementHeight = 6
        oBroadway.ElementBorderWidth = 3
        oBroadway.ElementBorderHeight = 2
        oBroadway.ElementForegroundColor = Color.Yellow
        oBroadway.ElementBackgroundColor = Color.Green
        oBroadway.ElementBorderColor = Color.Blue
        oBroadway.WidthBetweenCharactors = 10
        oBroadway.BorderWidth = 5
        oBitmap = Paint(oBroadway)
        Assert.Equal(Color.Yellow.ToArgb(), oBitmap.GetPixel(13, 10).ToArgb())
        Assert.Equal(Color.Green.ToArgb(), oBitmap.GetPixel(13, 20).ToArgb())
        Assert.Equal(Color.Blue.ToArgb(), oBitmap.GetPixel(8, 5).ToArgb())
        ' Cell 1, row 1: column 2 is lit and column 0 is not, each moved right by the gap.
        Assert.Equal(Color.Yellow.ToArgb(), oBitmap.GetPixel(93, 20).ToArgb())
        Assert.Equal(Color.Green.ToArgb(), oBitmap.GetPixel(73, 20).ToArgb())
        ' A round light leaves the corner of its cell in the control's BackColor.
        oBroadway.ElementShape = Broadway.Broadway.BroadwayElementShape.Round
        Assert.Equal(oBroadway.BackColor.ToArgb(), Paint(oBroadway).GetPixel(8, 5).ToArgb())
    End Sub

    <Fact()> _
    Public Sub SettersRepaintAtOnce()
        Dim oForm As Form = ShowForm(NewBroadway("T", 2))
        Dim oBroadway As Broadway.Broadway = oForm.Controls(0)
        Try
            Assert.True(WaitForScreen(oBroadway, 0, 1))
            oBroadway.ElementForegroundColor = Color.Blue
            Assert.Equal(Color.Blue.ToArgb(), LightColor(ReadScreen(oBroadway), 0, TopLeft))
        Finally
            oForm.Close()
        End Try
    End Sub

    <Fact()> _
    Public Sub ForceUpperCase()
        Dim oBroadway As Broadway.Broadway = NewBroadway("t", 1)
        Assert.Equal(Color.Gray.ToArgb(), LightColor(Paint(oBroadway), 0, TopLeft))
        oBroadway.ForceUpperCase = True
        Assert.Equal(Color.Red.ToArgb(), LightColor(Paint(oBroadway), 0, TopLeft))
    End Sub

    <Fact()> _
    Public Sub LogErrors()
        ' The test host has no entry assembly, so Application.ProductName, read in the library,
        ' is the library's own.
        Dim sLogFile As String = Application.ExecutablePath & "BroadwayExceptionLog.txt"
        Dim oBroadway As Broadway.Broadway = NewBroadway("T", 2)
        Dim iStart As Long = 0
        If IO.File.Exists(sLogFile) Then iStart = New IO.FileInfo(sLogFile).Length
        ' An error while scrolling: the scroll thread sleeps for -5 milliseconds.
        oBroadway.ScrollInterval = -5
        oBroadway.ScrollBanner = True
        Paint(oBroadway)
        Assert.True(WaitForLog(sLogFile, iStart, "Source: Broadway.ScrollCountdown"))
        ' An error while painting: Value is Nothing.
        oBroadway.ScrollBanner = False
        oBroadway.Value = Nothing
        Paint(oBroadway)
        Assert.True(WaitForLog(sLogFile, iStart, "Info: Object reference not set"))
        ' The control goes on painting.
        oBroadway.Value = "T"
        Assert.Equal(Color.Red.ToArgb(), LightColor(Paint(oBroadway), 0, TopLeft))
    End Sub

    Private Function NewBroadway(ByVal sValue As String, ByVal iCharactorCount As Short) As Broadway.Broadway
        Dim oBroadway As New Broadway.Broadway
        oBroadway.ScrollBanner = False
        oBroadway.CharactorCount = iCharactorCount
        oBroadway.Value = sValue
        Return oBroadway
    End Function

    Private Function Paint(ByVal oControl As Control) As Bitmap
        Dim oBitmap As New Bitmap(oControl.Width, oControl.Height)
        oControl.DrawToBitmap(oBitmap, New Rectangle(0, 0, oControl.Width, oControl.Height))
        Return oBitmap
    End Function

    ' The centre of a light with the default geometry: cells start at ElementBorderWidth (1).
    Private Function LightColor(ByVal oBitmap As Bitmap, ByVal iCell As Integer, ByVal iLight As Integer) As Integer
        Return oBitmap.GetPixel(1 + 30 * iCell + (iLight Mod 5) * 6 + 3, (iLight \ 5) * 6 + 3).ToArgb()
    End Function

    Private Function AllDark(ByVal oBitmap As Bitmap, ByVal iCell As Integer) As Boolean
        For iLight As Integer = 0 To 34
            If LightColor(oBitmap, iCell, iLight) <> Color.Gray.ToArgb() Then Return False
        Next
        Return True
    End Function

    Private Function ShowForm(ByVal oBroadway As Broadway.Broadway) As Form
        Dim oForm As New Form
        oForm.StartPosition = FormStartPosition.Manual
        oForm.Location = New Point(0, 0)
        oForm.Controls.Add(oBroadway)
        oForm.Show()
        Return oForm
    End Function

    ' The screen is read, not painted again: it shows what the scroll thread painted last.
    Private Function ReadScreen(ByVal oBroadway As Broadway.Broadway) As Bitmap
        Dim oBitmap As New Bitmap(oBroadway.Width, oBroadway.Height)
        Using oGraphics As Graphics = Graphics.FromImage(oBitmap)
            oGraphics.CopyFromScreen(oBroadway.PointToScreen(Point.Empty), Point.Empty, oBitmap.Size)
        End Using
        Return oBitmap
    End Function

    ' Pumps messages until cell iLit shows "T" and cell iDark is dark, for 5 seconds at most.
    Private Function WaitForScreen(ByVal oBroadway As Broadway.Broadway, ByVal iLit As Integer, ByVal iDark As Integer) As Boolean
        Dim dtEnd As DateTime = Now.AddSeconds(5)
        Dim oBitmap As Bitmap
        Do While Now < dtEnd
            Application.DoEvents()
            oBitmap = ReadScreen(oBroadway)
            If LightColor(oBitmap, iLit, TopLeft) = Color.Red.ToArgb() AndAlso AllDark(oBitmap, iDark) Then Return True
            Threading.Thread.Sleep(10)
        Loop
        Return False
    End Function

    ' Waits, 5 seconds at most, for sText to be appended to the log after its first iStart bytes.
    Private Function WaitForLog(ByVal sLogFile As String, ByVal iStart As Long, ByVal sText As String) As Boolean
        Dim dtEnd As DateTime = Now.AddSeconds(5)
        Do While Now < dtEnd
            If IO.File.Exists(sLogFile) AndAlso IO.File.ReadAllText(sLogFile).Substring(iStart).Contains(sText) Then Return True
            Threading.Thread.Sleep(10)
        Loop
        Return False
    End Function
End Class
