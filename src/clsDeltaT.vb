Friend Class clsDeltaT
    ' Delta T is not applied: TrueHBody takes the fix as dynamical time. Callers only create this class.
End Class
