' Holds the main window's state as partial-class fields shared by its other members: per-channel
' peak maps, volume and amplitude maps, and measured properties for a source and a destination
' recording, plus open and save paths, temporary WAV paths and preview settings. Disposal releases
' the designer's component container first and then the base form, with the base call in Finally
' so it runs even if releasing the container throws.
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public NotInheritable Class frmMain
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' The container is released only on an explicit dispose; during finalization
            ' (disposing is False) it is left alone, and a form that never created the container
            ' skips this step.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Private wgMixer As WaveGenix.AudioPlayer

    Private IsLoudestAmplitude As Boolean

    Private currentCursor As Cursor
    Private userCancel As Boolean

    Private arrayPathOpen() As String
    Private arrayPathSave() As String
    Private folPathOpen As String
    Private folPathSave As String

    ''' <summary>
    ''' Peak maps are kept as separate arrays for the left and right channels, for both the source
    ''' and the destination.
    ''' </summary>
    Private SourcePeakMapL() As modWaveEffects7.udtPeak
    Private SourcePeakMapR() As modWaveEffects7.udtPeak
    Private DestinationPeakMapL() As modWaveEffects7.udtPeak
    Private DestinationPeakMapR() As modWaveEffects7.udtPeak
    Private SelectedChannel As Short

    Private dblVolMapL() As Double
    Private dblVolMapR() As Double
    Private dblAmpMapL() As Double
    Private dblAmpMapR() As Double

    ''' <summary>
    ''' Source and destination carry matching field sets (bit depth, channel count, sample rate,
    ''' duration, and per-channel BPM, RMS, maximum amplitude and noise RMS), so the two recordings
    ''' can be described side by side.
    ''' </summary>
    Private SourceFilename As String
    Private SourceBitdepth As Short
    Private SourceChannels As Short
    Private SourceSamplerate As Integer
    Private SourceTimeSeconds As Double
    Private SourceBpmLeft As Double
    Private SourceBpmRight As Double
    Private SourceRmsLeft As Double
    Private SourceRmsRight As Double
    Private SourceMaxAmpLeft As Double
    Private SourceMaxAmpRight As Double
    Private SourceMaxAmp As Double
    Private SourceNoiseRmsLeft As Double
    Private SourceNoiseRmsRight As Double

    Private DestinationFilename As String
    Private DestinationBitdepth As Short
    Private DestinationChannels As Short
    Private DestinationSamplerate As Integer
    Private DestinationTimeSeconds As Double
    Private DestinationBpmLeft As Double
    Private DestinationBpmRight As Double
    Private DestinationRmsLeft As Double
    Private DestinationRmsRight As Double
    Private DestinationMaxAmpLeft As Double
    Private DestinationMaxAmpRight As Double
    Private DestinationMaxAmp As Double
    Private DestinationNoiseRmsLeft As Double
    Private DestinationNoiseRmsRight As Double
    Private DestinationParameter As Double
    Private DestinationParameterMin As Double
    Private DestinationParameterMax As Double
    Private DestinationParameterScale As Double
    Private previewPosition As Double

    Private tmpWavSrcSegment As String
    Private tmpWavDst1 As String
    Private tmpWavDst2 As String
    Private tmpWavDst3 As String
    Private prevPosCentrePcent As Double
    Private prevLenSeconds As Double
    Private previewIsReady As Boolean

    Private EffParam As Double

    Private SourceImagePlotLeft As clsWaveImage7
    Private SourceImagePlotRight As clsWaveImage7

    Private unlock_demo_version As software_unlocking_key_code
    Private register_full_version As software_unlocking_key_code

End Class
