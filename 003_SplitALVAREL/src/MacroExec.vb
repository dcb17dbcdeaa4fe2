Imports LibExpeDataUI

''' <summary>
''' Runs a graph or analyze command function, found by its method name in ModGraphCommands or
''' ModAnalyzeCommands, and returns the macro text it builds.
''' </summary>
Public Class MacroExec
    Public Function ReadFunction(name As String) As String
        Dim m = If(GetType(ModGraphCommands).GetMethod(name), GetType(ModAnalyzeCommands).GetMethod(name))
        ' The menus pass no event data on, so the command sees the program's own selection and
        ' active channel, which Graph_OnSelectionChange and Graph_OnChannelChange keep in step.
        Dim args As New GraphEventArgs With {.CursorStart = zCursor.FromSample, .CursorEnd = zCursor.ToSample, .Samples = ALVAREL.Samples,
            .SelectedChannels = {ALVAREL.Units(ALVAREL.Active)}, .SelectedChannelIndices = {ALVAREL.Active}}
        ' Called through a delegate, not MethodInfo.Invoke, so a GraphCommandException reaches the
        ' menu's handler unwrapped.
        Dim command = CType([Delegate].CreateDelegate(GetType(Func(Of Object, GraphEventArgs, String)), m), Func(Of Object, GraphEventArgs, String))
        Return command(Graph, args)
    End Function
End Class
