''' <summary>
''' Returns every string passed to tr unchanged, so text passes through as written.
''' </summary>
Module Translate
    Function tr(str As String) As String
        Return str
    End Function


End Module
