' Wraps one shared SpeechSynthesizer held in a module field, created by TTS_Initialize and
' released by TTS_CloseAll. The voice, rate and volume setters each call TTS_Stop first, so
' settings change only while nothing is speaking. Every member except TTS_Initialize and
' TTS_CloseAll uses the field without a Nothing check, so TTS_Initialize must run first.
Option Strict Off
Option Explicit On

Imports System.Speech.Synthesis

Module Module_Speech

    Dim TTS As SpeechSynthesizer = Nothing

    Friend Sub TTS_Initialize()
        ' Repeated calls keep the existing synthesizer and its current settings.
        If TTS IsNot Nothing Then Exit Sub
        TTS = New SpeechSynthesizer
        ' The index is 1-based and clamped, so with fewer than three installed voices the last one
        ' is chosen.
        TTS_SelectVoice(3)
        TTS_SetSpeed(0)
        TTS_SetVolume(80)
    End Sub
    Friend Sub TTS_CloseAll()
        If TTS Is Nothing Then Exit Sub
        TTS_Stop()
        TTS.Dispose()
        TTS = Nothing
    End Sub
    Friend Sub TTS_SelectVoice(ByVal VoiceIndex As Integer)
        TTS_Stop()
        ' VoiceIndex is 1-based, matching the Index column of TTS_GetInstalledVoices; with four
        ' voices, 9 becomes 4 and selects item 3.
        If VoiceIndex < 1 Then VoiceIndex = 1
        If VoiceIndex > TTS.GetInstalledVoices.Count Then VoiceIndex = TTS.GetInstalledVoices.Count
        TTS.SelectVoice(TTS.GetInstalledVoices.Item(VoiceIndex - 1).VoiceInfo.Name)
    End Sub
    Friend Sub TTS_SetSpeed(ByVal speed As Integer)
        TTS_Stop()
        ' Clamped to -10 through 10, the range SpeechSynthesizer.Rate accepts.
        If speed < -10 Then speed = -10
        If speed > 10 Then speed = 10
        TTS.Rate = speed
    End Sub
    Friend Sub TTS_SetVolume(ByVal volume As Integer)
        TTS_Stop()
        If volume < 0 Then volume = 0
        If volume > 100 Then volume = 100
        TTS.Volume = volume
    End Sub
    Friend Sub TTS_SpeakText(ByVal text As String)
        ' Returns at once; the text is queued behind any speech still playing.
        TTS.SpeakAsync(text)
    End Sub
    Friend Sub TTS_Stop()
        TTS.SpeakAsyncCancelAll()
        ' A paused synthesizer would stay Paused, so without resuming, the wait loop below would
        ' not end.
        TTS.Resume()
        ' Blocks the caller, checking every 10 ms, until the synthesizer reports Ready after
        ' cancelling queued and current speech and resuming.
        Do : System.Threading.Thread.Sleep(10)
        Loop While TTS.State <> SynthesizerState.Ready
    End Sub
    Friend Sub TTS_Pause()
        TTS.Pause()
    End Sub
    Friend Sub TTS_Resume()
        TTS.Resume()
    End Sub

    Friend Function TTS_GetInstalledVoices() As String
        ' Numbering starts at 1, so a listed index can be passed straight to TTS_SelectVoice.
        Dim index As Integer = 1
        Dim msg As String = vbCrLf
        msg = msg & "--------------------------------------------------------------" & vbCrLf
        msg = msg & " Index  Name                          Culture  Gender   Age   " & vbCrLf
        msg = msg & "--------------------------------------------------------------" & vbCrLf
        For Each v As InstalledVoice In TTS.GetInstalledVoices
            ' PadRight never truncates, so a value longer than its width pushes the later columns
            ' right.
            msg = msg _
                & " " _
                & (index.ToString).PadRight(7) _
                & (v.VoiceInfo.Name).PadRight(30) _
                & (v.VoiceInfo.Culture.ToString).PadRight(9) _
                & (v.VoiceInfo.Gender.ToString).PadRight(9) _
                & (v.VoiceInfo.Age.ToString) _
                & vbCrLf
            index += 1
        Next
        msg = msg & "--------------------------------------------------------------" & vbCrLf
        Return msg
    End Function

    Friend Function TTS_SynthesizerReady() As Boolean
        Return (TTS.State = SynthesizerState.Ready)
    End Function
    Friend Function TTS_SynthesizerPaused() As Boolean
        Return (TTS.State = SynthesizerState.Paused)
    End Function
    Friend Function TTS_SynthesizerSpeaking() As Boolean
        Return (TTS.State = SynthesizerState.Speaking)
    End Function

End Module
