''' <summary>
''' The sample window of SplosnaRTF: formatted text, a bullet and a table, as the editor makes them.
''' </summary>
Public Class Prikazi_Primer

    Private Sub Prikazi_Primer_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        RichTextBox1.Rtf = "{\rtf1\ansi\ansicpg1250\deff0{\fonttbl{\f0\fswiss Arial;}}" &
            "\f0\fs20{\b Krepko} {\i po\'9aevno} {\ul pod\'e8rtano}\par" &
            "{\pntext\'b7\tab}{\*\pn\pnlvlblt\pnf0\pnindent0{\pntxtb\'b7}}\fi-200\li200 alineja\par\pard" &
            "\trowd\cellx2000\cellx4000\cellx6000 \intbl \'8aifra\cell Naziv\cell Koli\'e8ina\cell\row" &
            "\trowd\cellx2000\cellx4000\cellx6000 \intbl 0001\cell Izdelek\cell 10\cell\row\pard\par}"
    End Sub
End Class
