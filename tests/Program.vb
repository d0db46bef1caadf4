' The tests share the program's globals, so they run one at a time, each after the start.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Friend Module Program
    ' the program's forms, reached as the program reaches them: through their default instances
    Friend ReadOnly Property frmMain As frmMain = LunaCal.My.MyProject.Forms.frmMain
    Friend ReadOnly Property frmDate As frmDate = LunaCal.My.MyProject.Forms.frmDate
    Friend ReadOnly Property frmTime As frmTime = LunaCal.My.MyProject.Forms.frmTime

    ''' <summary>
    ''' Runs the program's start (texts, options, default place, now) as the main window does.
    ''' </summary>
    Friend Sub Start()
        Dim blnValid As Boolean
        frmMain.StartUp(blnValid)
        Assert.True(blnValid)
    End Sub

    ' the program's day number of a Gregorian date
    Friend Function Fix(ByVal intYear As Integer, ByVal intMonth As Integer, ByVal intDay As Integer) As Integer
        Return New clsGregorian().gregorian_fixed(intYear, intMonth, intDay)
    End Function
End Module
