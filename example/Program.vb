''' <summary>
''' The example program: one Broadway on a form, scrolling the text given as the first
''' command-line argument, until the window is closed.
''' </summary>
Module Program
    <STAThread()> _
    Sub Main(ByVal args() As String)
        Dim oForm As New Form
        Dim oBroadway As New Broadway.Broadway
        Dim iLight As Integer

        oBroadway.CharactorCount = 12
        oBroadway.Value = If(args.Length > 0, args(0), "HELLO WORLD")
        oBroadway.Dock = DockStyle.Fill
        ' Each light is ElementWidth plus a border on each side, and a cell is 5 lights by 7.
        iLight = oBroadway.ElementWidth + (oBroadway.ElementBorderWidth * 2)
        oForm.ClientSize = New Size(iLight * 5 * oBroadway.CharactorCount + oBroadway.ElementBorderWidth, iLight * 7)
        oForm.Text = "Broadway"
        oForm.Controls.Add(oBroadway)
        Application.Run(oForm)
    End Sub
End Module
