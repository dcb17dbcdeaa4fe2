' STAND-IN for speech output. This machine has no speech device and Mono has no System.Speech,
' so instead of speaking, Speak writes the text to the NLog log (logger "Speech", level Info).
' Compiled into SplitALVAREL (see SplitALVAREL.vbproj); SayIt (Module1.54.vb) is its caller.
Public Class SpeechSynthesizer
    Private Shared ReadOnly _log As NLog.Logger = NLog.LogManager.GetLogger("Speech")

    Public Sub Speak(ByVal text As String)
        _log.Info(text)
    End Sub
End Class
