''' <summary>
''' Reads standard input a line at a time and passes each known command to its TTS_ routine,
''' ignoring unknown commands. Initialization comes first, and closing waits until input ends and
''' speaking stops.
''' </summary>
Module Module_Main

    ' Takes a command a line, such as "voice 2", until the input ends.
    Sub Main()
        TTS_Initialize()
        Dim line As String = Console.ReadLine
        Do While line IsNot Nothing
            ' "voice 2" gives arg "2", while a bare "stop" gives "", which Val reads as 0.
            Dim arg As String = Mid(line, InStr(line & " ", " ") + 1)
            Select Case line.Split(" "c)(0)
                Case "voices" : Console.Write(TTS_GetInstalledVoices())
                Case "voice" : TTS_SelectVoice(Val(arg))
                Case "speed" : TTS_SetSpeed(Val(arg))
                Case "volume" : TTS_SetVolume(Val(arg))
                Case "say" : TTS_SpeakText(arg)
                Case "stop" : TTS_Stop()
                Case "pause" : TTS_Pause()
                Case "resume" : TTS_Resume()
                Case "state" : Console.WriteLine("Ready {0} Speaking {1} Paused {2}",
                    TTS_SynthesizerReady(), TTS_SynthesizerSpeaking(), TTS_SynthesizerPaused())
            End Select
            line = Console.ReadLine
        Loop
        Do While TTS_SynthesizerSpeaking() : System.Threading.Thread.Sleep(10)
        Loop
        TTS_CloseAll()
    End Sub

End Module
