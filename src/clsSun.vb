Friend Class clsSun
    ' The Sun's own computations live in clsHBody.TrueHBody; callers only create this class.
End Class
