''' <summary>
''' The example program: one Broadway on a form, scrolling the text given as the first
''' command-line argument, until the window is closed.
''' </summary>
Module Program
    <STAThread()> _
    Sub Main(ByVal args() As String)
        Dim oForm As New Form
        Dim oBroadway As New Broadway.Broadway

        oBroadway.CharactorCount = 12
        oBroadway.Value = If(args.Length > 0, args(0), "HELLO WORLD")
        oBroadway.Dock = DockStyle.Fill
        ' A light is its size plus a border on each side, and a cell is 5 lights by 7.
        oForm.ClientSize = New Size((oBroadway.ElementWidth + (oBroadway.ElementBorderWidth * 2)) * 5 * oBroadway.CharactorCount + oBroadway.ElementBorderWidth, _
                                    (oBroadway.ElementHeight + (oBroadway.ElementBorderHeight * 2)) * 7)
        oForm.Text = "Broadway"
        oForm.Controls.Add(oBroadway)
        Application.Run(oForm)
    End Sub
End Module
