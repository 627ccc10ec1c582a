Partial Class parámetrosDifusion
    Inherits StudioForm

End Class
