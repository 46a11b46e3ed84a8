''' <summary>
''' A DataGridView column for rich-text (RTF) values: the cells show the text of the RTF. The
''' column is read-only, so editing cannot replace the RTF with plain text.
''' </summary>
Public Class RTBDataGridViewcolumn
    Inherits DataGridViewColumn

    Public Sub New()
        MyBase.New(New RTBDataGridViewCell)
        Me.ReadOnly = True
    End Sub
End Class

Public Class RTBDataGridViewCell
    Inherits DataGridViewTextBoxCell

    Private Shared _objRTB As RichTextBox

    Protected Overrides Function GetFormattedValue(ByVal value As Object, ByVal rowIndex As Integer, ByRef cellStyle As DataGridViewCellStyle, ByVal valueTypeConverter As System.ComponentModel.TypeConverter, ByVal formattedValueTypeConverter As System.ComponentModel.TypeConverter, ByVal context As DataGridViewDataErrorContexts) As Object
        Dim _sVsebina As String = If(value Is Nothing OrElse IsDBNull(value), "", value.ToString)
        If _sVsebina.StartsWith("{\rtf") Then
            If _objRTB Is Nothing Then _objRTB = New RichTextBox
            _objRTB.Rtf = _sVsebina
            _sVsebina = _objRTB.Text.TrimEnd(vbCr, vbLf)
        End If
        Return _sVsebina
    End Function
End Class
