' Stand-in for Windows' speech engine: what Module_Speech calls, spoken by espeak-ng into WAV
' files numbered in speaking order, in the folder SPEECH_OUT names.
Namespace Global.System.Speech.Synthesis

    Public Enum SynthesizerState
        Ready
        Speaking
        Paused
    End Enum

    Public Class VoiceInfo
        Public Name, Culture, Gender, Age, File As String
    End Class

    Public Class InstalledVoice
        Public VoiceInfo As VoiceInfo
    End Class

    Public Class SpeechSynthesizer

        ''' <summary>
        ''' Rate and Volume are plain fields that take any value here, whereas the real
        ''' SpeechSynthesizer throws for a Rate outside -10 to 10 or a Volume outside 0 to 100.
        ''' </summary>
        Public Rate, Volume As Integer
        Dim Voice As String, Running As Process, IsPaused As Boolean, Count, Cancels As Integer
        Dim Last As Task = Task.CompletedTask

        ' After its header, espeak-ng lists a voice a line: Pty Language Age/Gender VoiceName File
        Public Function GetInstalledVoices() As List(Of InstalledVoice)
            Dim list As New ProcessStartInfo("espeak-ng", "--voices") With {.RedirectStandardOutput = True}
            Return Process.Start(list).StandardOutput.ReadToEnd.Trim.Split(vbLf).Skip(1).
                Select(Function(line) line.Split(" "c, StringSplitOptions.RemoveEmptyEntries)).
                Select(Function(f) New InstalledVoice With {.VoiceInfo = New VoiceInfo With {.Culture = f(1),
                    .Age = f(2).Split("/"c)(0), .Gender = f(2).Split("/"c)(1), .Name = f(3), .File = f(4)}}).ToList
        End Function

        Public Sub SelectVoice(ByVal name As String)
            Voice = GetInstalledVoices.Find(Function(v) v.VoiceInfo.Name = name).VoiceInfo.File
        End Sub

        Public Sub SpeakAsync(ByVal text As String)
            Dim ticket As Integer = Cancels
            Last = Last.ContinueWith(Sub() Speak(text, ticket))
        End Sub

        ' Speaks once not paused, unless cancelled meanwhile; Rate 0 is 175 words a minute.
        Sub Speak(ByVal text As String, ByVal ticket As Integer)
            Do While IsPaused : Threading.Thread.Sleep(10)
            Loop
            If ticket <> Cancels Then Exit Sub
            Count += 1
            Dim wav As String = IO.Path.Join(Environment.GetEnvironmentVariable("SPEECH_OUT"), Count & ".wav")
            Running = Process.Start("espeak-ng", {"-v" & Voice, "-s" & CInt(175 * 3 ^ (Rate / 10)), "-a" & Volume, "-w" & wav, text})
            If ticket <> Cancels Then Running.Kill()
            Running.WaitForExit()
        End Sub

        Public Sub SpeakAsyncCancelAll()
            Cancels += 1
            Running?.Kill()
        End Sub

        Public Sub Pause()
            IsPaused = True
        End Sub

        Public Sub [Resume]()
            IsPaused = False
        End Sub

        Public ReadOnly Property State As SynthesizerState
            Get
                Return If(IsPaused, SynthesizerState.Paused, If(Last.IsCompleted, SynthesizerState.Ready, SynthesizerState.Speaking))
            End Get
        End Property

        ''' <summary>
        ''' Dispose does nothing here, whereas the real class releases its resources.
        ''' </summary>
        Public Sub Dispose()
        End Sub

    End Class

End Namespace
