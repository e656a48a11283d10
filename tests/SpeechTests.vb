''' <summary>
''' xUnit tests that feed the program commands through redirected standard input and inspect the WAV
''' files it writes. The constructor points SPEECH_OUT at a new temporary folder, and xUnit builds a
''' fresh instance for each test, so files from one test never reach another, though they pile up
''' across Run calls within one test.
''' </summary>
Public Class SpeechTests

    Dim Out As String = IO.Directory.CreateTempSubdirectory.FullName

    Sub New()
        Environment.SetEnvironmentVariable("SPEECH_OUT", Out)
    End Sub

    ' Runs the program on these command lines, then "say Hi", and reads the WAV files it leaves.
    Function Run(ByVal ParamArray lines As String()) As Byte()()
        Console.SetIn(New IO.StringReader(String.Join(vbLf, lines.Append("say Hi"))))
        ' Main returns once input ends and queued speech is finished, and the wait gives up after
        ' 60 seconds.
        Task.Run(AddressOf Module_Main.Main).Wait(60000)
        Return IO.Directory.GetFiles(Out).Select(AddressOf IO.File.ReadAllBytes).ToArray
    End Function

    <Fact>
    Sub SettingsChangeSpeechWithinTheirRanges()
        Dim first As Byte() = Run("voice 3", "speed 0", "volume 80")(0)
        Assert.NotEqual(first, Run("voice -1", "voice 999")(0))
        Dim fast As Byte() = Run("speed 99")(0)
        Assert.True(fast.Length < first.Length)
        Assert.Equal(fast, Run("speed 10")(0))
        ' Skipping the 44-byte WAV header leaves only the samples, so a maximum of 0 means the
        ' file is silent.
        Assert.Equal(0, Run("volume -5")(0).Skip(44).Max)
        Assert.Equal(first, Run()(0))
    End Sub

    <Fact>
    Sub VoicesAreListedAndSpeechQueued()
        TTS_Initialize()
        Assert.Matches("\n 1 +Afrikaans +af +M +--", TTS_GetInstalledVoices())
        TTS_SpeakText("Hello")
        Assert.True(TTS_SynthesizerSpeaking())
        ' Two files are expected: the Hello queued above and the Hi that Run adds.
        Assert.Equal(2, Run().Length)
    End Sub

    <Fact>
    Sub PausedTextWaitsForResume()
        TTS_Initialize()
        TTS_Pause()
        TTS_SpeakText("Hello")
        Threading.Thread.Sleep(100)
        Assert.True(TTS_SynthesizerPaused())
        Assert.Empty(IO.Directory.GetFiles(Out))
        ' The paused Hello is spoken after resume, alongside Run's Hi.
        Assert.Equal(2, Run("resume").Length)
    End Sub

    <Fact>
    Sub StopAndCloseDropSpeech()
        ' The dropped text must leave no file, so only Run's Hi remains.
        Assert.Single(Run("pause", "say dropped", "stop"))
        TTS_Initialize()
        TTS_SpeakText(Space(3000).Replace(" ", "word "))
        Threading.Thread.Sleep(100)
        TTS_CloseAll()
        Assert.Empty(Process.GetProcessesByName("espeak-ng"))
    End Sub

End Class
