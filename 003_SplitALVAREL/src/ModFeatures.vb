Module ModFeatures
    ''' <summary>
    ''' Module-wide flag visible to all code; it starts as True, so BindLiveMacros binds the graph commands.
    ''' </summary>
    Public LiveMacros As Boolean = True
End Module
