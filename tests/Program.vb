' The tests share the program's globals, so they run one at a time, each after the start.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Friend Module Program
    ' the program's forms, reached as the program reaches them: through their default instances
    Friend ReadOnly Property frmMain As frmMain = LunaCal.My.MyProject.Forms.frmMain
    Friend ReadOnly Property frmDate As frmDate = LunaCal.My.MyProject.Forms.frmDate
    Friend ReadOnly Property frmTime As frmTime = LunaCal.My.MyProject.Forms.frmTime
    Friend ReadOnly Property frmLocation As frmLocation = LunaCal.My.MyProject.Forms.frmLocation
    Friend ReadOnly Property frmWeather As frmWeather = LunaCal.My.MyProject.Forms.frmWeather
    Friend ReadOnly Property frmGraph As frmGraph = LunaCal.My.MyProject.Forms.frmGraph

    ''' <summary>
    ''' Runs the program's start (texts, options, default place, now) as the main window does.
    ''' </summary>
    ' Message boxes the program showed; the tests answer them, since no one else is there to.
    Friend intMessages As Integer
    Private WithEvents tmrAnswer As Timer

    Friend Sub Start()
        Dim blnValid As Boolean
        If tmrAnswer Is Nothing Then
            tmrAnswer = New Timer With {.Interval = 50}
            tmrAnswer.Start()
        End If
        frmMain.StartUp(blnValid)
        Assert.True(blnValid)
    End Sub

    ' The timer ticks inside the modal loop of a message box or dialog: it counts MsgBox's boxes
    ' and answers every box and dialog with OK.
    Private Sub tmrAnswer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles tmrAnswer.Tick
        For Each objForm As Form In Application.OpenForms.Cast(Of Form).ToList()
            If objForm.Modal Then
                If objForm.GetType().Name = "MessageBoxForm" Then intMessages += 1
                objForm.DialogResult = DialogResult.OK
                If objForm.AcceptButton IsNot Nothing Then objForm.AcceptButton.PerformClick()
            End If
        Next
    End Sub

    ' the program's day number of a Gregorian date
    Friend Function Fix(ByVal intYear As Integer, ByVal intMonth As Integer, ByVal intDay As Integer) As Integer
        Return New clsGregorian().gregorian_fixed(intYear, intMonth, intDay)
    End Function
End Module
