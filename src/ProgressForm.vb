' Wraps a ProgressBar so callers set its maximum and value, step it and read the value back;
' SetValue and ForcePaint call Invalidate and Update so the bar repaints without waiting for the
' message loop.
Partial Friend Class ProgressForm
    Public Sub New()
        MyBase.New()
        'この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()
    End Sub

    Friend Sub SetMax(ByVal value As Integer)
        ProgressBar1.Maximum = value
    End Sub
    Friend Sub SetValue(ByVal value As Integer)
        ProgressBar1.Value = value
        ProgressBar1.Invalidate()
        ProgressBar1.Update()
    End Sub
    Friend Sub PerformStep()
        ProgressBar1.PerformStep()
    End Sub
    Friend Function GetValue() As Integer
        Return ProgressBar1.Value
    End Function

    Friend Sub ForcePaint()
        ProgressBar1.Invalidate()
        ProgressBar1.Update()
        Return
    End Sub

End Class
