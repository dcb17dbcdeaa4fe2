Module ModFeatures
    ''' <summary>
    ''' Module-wide flag visible to all code; it starts as False.
    ''' </summary>
    Public LiveMacros As Boolean = False
End Module
