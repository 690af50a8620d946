' Windows Forms user control that edits one instrument: its pitch multipliers, its envelope (ADSR
' or one of five gain modes), the sample it uses, and a preview through an on-screen piano. The
' Load handler builds the gain and ADSR control groups, marks the view loaded and then loads any
' instrument queued by an earlier LoadInstrument call. LoadInstrument pushes instrument values
' into the controls with IsLoadingInstrument set, so the change handlers write plain properties;
' afterwards the same handlers treat control changes as user edits and call the instrument's Set*
' methods. Read-only mode disables the editing controls, and piano key events export SPC data and
' play it on the shared global sound player.
Imports System.Windows.Forms.LayoutEngine
Imports SMME.Common
Imports SMME.Project
Imports SMME.SnesApu
Imports SMME.Controls.ctlPianoKeys

Namespace Controls
Public Class ctlInstrumentView
    Implements SMME.Interfaces.IProjectItemView

    ''' <summary>
    ''' Reassigned to the shared global player each time a note is played or playback is stopped.
    ''' </summary>
    Private WithEvents _SoundPlayer As SMME.SnesApu.Player

    ''' <summary>
    ''' Both flags start False before InitializeComponent, so handlers that check IsLoaded ignore
    ''' events raised while the designer code sets initial control values.
    ''' </summary>
    Public Sub New()
        Me.IsLoadingInstrument = False
        Me.IsLoaded = False
        InitializeComponent()
    End Sub

#Region "Properties"
    ''' <summary>
    ''' The instrument that is currently loaded
    ''' </summary>
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    <System.ComponentModel.Browsable(False)> _
    Public Property Instrument() As Instrument
        Get
            Return _Instrument
        End Get
        Set(ByVal value As Instrument)
            ' RefreshDebugInfo runs only when SetWithDiff returns True.
            If SMME.Globals.SetWithDiff(_Instrument, value) Then
                RefreshDebugInfo()
            End If
        End Set
    End Property
    <System.ComponentModel.Browsable(False)> _
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property SoundFile() As SoundFile
        Get
            ' Reads through to the instrument's sample, so with no instrument there is no sample
            ' either.
            If Instrument Is Nothing Then Return Nothing
            Return Instrument.SoundFile
        End Get
        Set(ByVal value As SoundFile)
            ' Clearing the sample with no instrument loaded does nothing; assigning a real sample
            ' with no instrument throws.
            If Instrument Is Nothing Then
                If value Is Nothing Then Return
                Throw New System.Exception("Can't set SoundFile because there is no instrument")
            Else
                With Instrument
                    If SMME.Globals.SetWithDiff(.SoundFile, value) Then
                        RefreshSoundFile()
                    End If
                End With
            End If
        End Set
    End Property
    ''' <summary>
    ''' Specifies if the instrument is currently loading. Will be false just before load complete is passed.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property IsLoadingInstrument() As Boolean
        Get
            Return _IsLoadingInstrument
        End Get
        Set(ByVal value As Boolean)
            _IsLoadingInstrument = value
        End Set
    End Property
    ''' <summary>
    ''' Specifies if the view is currently loaded.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property IsLoaded() As Boolean
        Get
            Return _IsLoaded
        End Get
        Set(ByVal value As Boolean)
            _IsLoaded = value
        End Set
    End Property
    ''' <summary>
    ''' allows queueing of an instrument to load when the control is loaded.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Private Property InstrumentToLoad() As Instrument
        Get
            Return _InstrumentToLoad
        End Get
        Set(ByVal value As Instrument)
            _InstrumentToLoad = value
        End Set
    End Property
#Region "Caching arrays"
#Region "Controls"
    ''' <summary>
    ''' All controls that need to be disabled when the selected item is read-only
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Private ReadOnly Property EditingControls() As Control()
        Get
            ' A new array is built on each call, but it holds the same control references, so the
            ' Contains check in EnableControl still matches. Only trackbars, gain radio buttons
            ' and the ADSR checkbox are listed; labels are not, so they stay enabled in read-only
            ' mode.
            Return New Control() {Me.tbMajorMult, Me.tbMinorMult, Me.tbLevel, Me.btnDirect, Me.btnLinInc, Me.btnLinDec, Me.btnBentInc, _
                                  Me.btnExpDec, Me.chkASDR, Me.tbAttack, Me.tbDecay, Me.tbSustain, Me.tbRelease}
        End Get
    End Property
    ''' <summary>
    ''' Controls that are enabled when gain mode is selected
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Private Property GainControls() As Control()
        Get
            ' Nothing until the Load handler fills it; unlike EditingControls it includes the
            ' labels, so the whole gain group greys out together.
            Return _GainControls
        End Get
        Set(ByVal value As Control())
            _GainControls = value
        End Set
    End Property
    ''' <summary>
    ''' Controls that are enabled when ADSR mode is selected
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Private Property AdsrControls() As Control()
        Get
            Return _AdsrControls
        End Get
        Set(ByVal value As Control())
            _AdsrControls = value
        End Set
    End Property
#End Region
    <System.ComponentModel.Browsable(False)> _
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Private Property GainDivisor() As Integer
        Get
            ' Scale between the tbLevel trackbar and the instrument's GainLevel: 1 in Direct mode,
            ' 4 in the other gain modes. With divisor 4, a trackbar value of 100 stores GainLevel
            ' 25, and loading GainLevel 25 sets the trackbar back to 100.
            Return _GainDivisor
        End Get
        Set(ByVal value As Integer)
            _GainDivisor = value
        End Set
    End Property
#End Region '/Caching arrays
    <System.ComponentModel.Browsable(False)> _
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property ActiveItem() As ProjectItem Implements SMME.Interfaces.IProjectItemView.ActiveItem
        Get
            ' Exposes the loaded instrument as the view's project item, Nothing when none is
            ' loaded.
            Return Instrument
        End Get
    End Property
    ''' <summary>
    ''' Sets the whole control to read-only mode
    ''' </summary>
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    <System.ComponentModel.Browsable(False)> _
    Public Property ReadOnlyMode() As Boolean
        Get
            Return _ReadOnlyMode
        End Get
        Set(ByVal value As Boolean)
            ' OnReadOnlyModeChange runs only when SetWithDiff returns True, so setting the same
            ' value again leaves control enabling untouched.
            If SMME.Globals.SetWithDiff(_ReadOnlyMode, value) Then
                OnReadOnlyModeChange()
            End If
        End Set
    End Property
#End Region

    Private Sub ctlInstrumentView_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The groups must exist before any instrument loads, because SetEnabledForGainAsdr loops
        ' over them; this is why LoadInstrument queues its argument until Load has run.
        Me.GainControls = New Control() {Me.lblLevelLabel, tbLevel, lblLevel, Me.btnDirect, Me.btnLinInc, Me.btnLinDec, Me.btnBentInc, Me.btnExpDec}
        Me.AdsrControls = New Control() {Me.lblAttackLabel, Me.tbAttack, Me.lblAttack, Me.lblDecayLabel, Me.tbDecay, Me.lblDecay, Me.lblSustainLabel, _
                                         Me.tbSustain, Me.lblSustain, Me.lblReleaseLabel, Me.tbRelease, Me.lblRelease}
        ' Starts at 1 to match Direct mode, the scale used before any gain radio button raises an
        ' event.
        Me.GainDivisor = 1
        Me.Instrument = Nothing
        ' Must be True before the queued instrument is loaded, or LoadInstrument would just queue
        ' it again.
        Me.IsLoaded = True
        If Me.InstrumentToLoad IsNot Nothing Then
            LoadInstrument(Me.InstrumentToLoad)
            Me.InstrumentToLoad = Nothing
        End If

        Me.grpDebugInfo.Visible = False
    End Sub

    Public Sub LoadInstrument(ByVal Instrument As Instrument)
        ' Before Load, only the argument of the latest call is kept; RefreshDebugInfo at the end
        ' still runs.
        If Not Me.IsLoaded Then
            Me.InstrumentToLoad = Instrument
        Else
            ' While set, each control change handler triggered below writes straight to instrument
            ' properties instead of calling the Set* methods used for user edits.
            Me.IsLoadingInstrument = True

            ' Assigned before any control value changes, because the handlers fired by those
            ' changes write into Me.Instrument.
            Me.Instrument = Instrument
            With Instrument
                tbMajorMult.Value = .PitchMultMajor
                tbMinorMult.Value = .PitchMultMinor
                ' Setting a trackbar's Value in code does not raise Scroll, so the pitch labels
                ' are filled in here rather than by the Scroll handlers.
                lblMajorMult.Text = .PitchMultMajor.ToString
                lblMinorMult.Text = .PitchMultMinor.ToString

                ' Changing Checked raises chkASDR_CheckedChanged, which stores the mode and
                ' updates which envelope group is enabled.
                If .Mode = Instrument.Modes.ADSR Then
                    chkASDR.Checked = True
                Else
                    chkASDR.Checked = False
                End If

                ' The radio buttons must be set before tbLevel below: checking one raises
                ' GainMode_CheckedChanged, which sets GainDivisor for that mode. An unmatched mode
                ' leaves the previous selection and divisor in place.
                Select Case .GainMode
                    Case Instrument.GainModes.Direct
                        btnDirect.Checked = True
                    Case Instrument.GainModes.LinearIncrease
                        btnLinInc.Checked = True
                    Case Instrument.GainModes.BentIncrease
                        btnBentInc.Checked = True
                    Case Instrument.GainModes.LinearDecrease
                        btnLinDec.Checked = True
                    Case Instrument.GainModes.ExponentialDecrease
                        btnExpDec.Checked = True

                End Select

                ' Example: GainLevel 20 in a non-Direct mode gives trackbar value 80; setting it
                ' raises tbLevel_ValueChanged, which stores Floor(80 / 4) = 20 back.
                tbLevel.Value = .GainLevel * Me.GainDivisor
                tbAttack.Value = .AdsrAttack
                tbDecay.Value = .AdsrDecay
                tbSustain.Value = .AdsrSustain
                tbRelease.Value = .AdsrRelease

                ' Redraws the sample and envelope from the instrument now that every value is in
                ' place.
                Me.RefreshSoundFile()
                Me.RefreshEnvelope()

                ' Applied last so that leaving read-only mode re-enables controls against the mode
                ' just loaded.
                Me.ReadOnlyMode = .IsReadOnly
            End With

            ' Cleared only after every control assignment, so any later control change counts as a
            ' user edit.
            Me.IsLoadingInstrument = False
        End If
        Me.RefreshDebugInfo()
    End Sub
    Private Sub RefreshSoundFile()
        If Me.SoundFile Is Nothing Then
            Me.lblSoundFileName.Text = "(none)"
            Me.WaveView.WaveData = Nothing
        Else
            Me.lblSoundFileName.Text = Me.SoundFile.Name
            Me.WaveView.WaveData = Me.SoundFile.WaveData
            ' The loop point is shown only for a looped instrument; otherwise the wave view's loop
            ' display is turned off.
            If Me.Instrument IsNot Nothing AndAlso Me.Instrument.IsLooped Then
                Me.WaveView.LoopSample = Me.Instrument.LoopPoint
            Else
                Me.WaveView.IsLooped = False
            End If
            ' Fits the whole sample into the view each time the sample changes.
            Me.WaveView.ZoomAll()
        End If
    End Sub
    Private Sub RefreshEnvelope()
        ' Requires an instrument to be loaded; the curve is drawn from either the four ADSR values
        ' or the gain mode (as a byte) and level.
        With Me.Instrument
            If .Mode = Instrument.Modes.ADSR Then
                Me.Envelope.LoadADSR(.AdsrAttack, .AdsrDecay, .AdsrSustain, .AdsrRelease)
            Else
                Me.Envelope.LoadGain(CByte(.GainMode), .GainLevel)
            End If
        End With
    End Sub
    Private Sub WaveDebugInfo()

    End Sub

    Public Sub RefreshItemData() Implements SMME.Interfaces.IProjectItemView.RefreshItemData
        ' The current instrument is kept in a local so it can be reloaded after Reset.
        Dim Instrument As Instrument = Me.Instrument
        Reset()
        LoadInstrument(Instrument)

    End Sub
    Private Sub OnReadOnlyModeChange()
        If Me.ReadOnlyMode Then
            SetReadOnlyMode()
        Else
            ResetReadOnlyMode()
        End If
    End Sub
    Private Sub SetReadOnlyMode()
        Dim ctl As Control
        ' Every editing control and the wave view are switched off together.
        For Each ctl In Me.EditingControls
            ctl.Enabled = False
        Next
        Me.WaveView.ReadOnlyMode = True
    End Sub
    Private Sub ResetReadOnlyMode()
        Dim ctl As Control
        ' After turning every editing control back on, ControlEnableCheck disables whichever
        ' envelope group is not in use.
        For Each ctl In Me.EditingControls
            ctl.Enabled = True
        Next
        Me.WaveView.ReadOnlyMode = False
        Me.ControlEnableCheck()
    End Sub
    Private Sub ControlEnableCheck()
        Me.SetEnabledForGainAsdr()
    End Sub
    Private Sub EnableControl(ByVal ctl As Control)
        ' In read-only mode editing controls stay disabled, while labels in the groups are still
        ' enabled.
        If Not (Me.ReadOnlyMode AndAlso Me.EditingControls.Contains(ctl)) Then
            ctl.Enabled = True
        End If
    End Sub
    Private Sub DisableControl(ByVal ctl As Control)
        ctl.Enabled = False
    End Sub
    Private Sub SetEnabledForGainAsdr()
        ' The two groups are mutually exclusive: with the ADSR box checked the gain group is
        ' disabled and the ADSR group enabled, and the reverse when it is clear.
        If Me.chkASDR.Checked Then
            Dim ctl As Control
            For Each ctl In Me.GainControls
                Me.DisableControl(ctl)
            Next
            Dim ctlAdsr As Control
            For Each ctlAdsr In Me.AdsrControls
                Me.EnableControl(ctlAdsr)
            Next
        Else
            Dim ctl As Control
            For Each ctl In Me.GainControls
                Me.EnableControl(ctl)
            Next

            Dim ctlAdsr As Control
            For Each ctlAdsr In Me.AdsrControls
                Me.DisableControl(ctlAdsr)
            Next
        End If
    End Sub
    Private Sub RefreshDebugInfo()
    End Sub
    ''' <summary>
    ''' A key press is silently ignored when there is no instrument, the instrument is a common
    ''' item, or it has no sample.
    ''' </summary>
    Private Sub PlayNote(ByVal NoteValue As Integer, ByVal Volume As Integer)
        If Me.Instrument Is Nothing Then Return
        If Me.Instrument.IsCommonItem Then Return
        If Me.Instrument.SoundFile Is Nothing Then Return

        Me._SoundPlayer = SMME.Globals.SoundPlayer
        Dim bytSpcBytes As Byte()
        ' A failed export (e.g. a sample too long) shows its message and plays nothing.
        Try
            bytSpcBytes = Me.Instrument.ExportSpcData(NoteValue, Volume)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Error Exporting SPC")
            Return
        End Try
        ' The player is one shared global object, so loading new SPC data replaces whatever it was
        ' playing.
        SMME.Globals.SoundPlayer.LoadSPC(bytSpcBytes)
        SMME.Globals.SoundPlayer.Play()
    End Sub
    ''' <summary>
    ''' Does not check the instrument, so a key release always stops and resets the shared player.
    ''' </summary>
    Private Sub StopPlayback()
        Me._SoundPlayer = SMME.Globals.SoundPlayer
        SMME.Globals.SoundPlayer.Stop()
        SMME.Globals.SoundPlayer.Reset()
    End Sub
#Region "Form Events"
    Private Sub ctlInstrumentView_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        With Me
            ' Each group fills the client width less twice its left margin and 4 more pixels, and
            ' its inner view fills the group less twice its own left margin; Math.Max keeps widths
            ' at least 1. Example: client width 600 with Left 8 gives 600 - (16 + 4) = 580.
            Me.grpSoundFile.Width = Math.Max(1, .ClientSize.Width - (Me.grpSoundFile.Left * 2 + 4))
            Me.WaveView.Width = Math.Max(1, Me.grpSoundFile.ClientSize.Width - (Me.WaveView.Left * 2))

            Me.grpKeyboard.Width = Math.Max(1, .ClientSize.Width - (Me.grpKeyboard.Left * 2 + 4))
            Me.Piano.Width = Math.Max(1, Me.grpKeyboard.ClientSize.Width - (Me.Piano.Left * 2))
        End With
    End Sub
#Region "Drag/drop"
    Private Sub ctlInstrumentView_DragDrop(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles MyBase.DragDrop
        ' A drop is accepted only outside read-only mode, for a sample from the same collection as
        ' the loaded instrument; SetSoundFile is then followed by RefreshSoundFile to redraw the
        ' name and waveform.
        If Me.ReadOnlyMode Then Return

        If e.Data Is Nothing Then Return

        Dim dfmt As DragDropModule.DragDropFormats = DragDropModule.GetDragDropFormat(e.Data)
        Dim file As SoundFile = Nothing
        If (dfmt = DragDropModule.DragDropFormats.SoundFile) Then
            file = CType(DragDropModule.GetDragDropObject(e.Data), SoundFile)

            If file.Collection Is Me.Instrument.Collection Then
                Me.Instrument.SetSoundFile(file)
                Me.RefreshSoundFile()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Applies the same tests as the drop handler so that the Link cursor appears only where a drop
    ''' would be accepted; otherwise Effect is left unchanged.
    ''' </summary>
    Private Sub ctlInstrumentView_DragOver(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles MyBase.DragOver
        If Me.ReadOnlyMode Then Return
        If e.Data Is Nothing Then Return
        Dim dfmt As DragDropModule.DragDropFormats = DragDropModule.GetDragDropFormat(e.Data)
        Dim file As SoundFile = Nothing
        If (dfmt = DragDropModule.DragDropFormats.SoundFile) Then
            file = CType(DragDropModule.GetDragDropObject(e.Data), SoundFile)

            If file.Collection Is Me.Instrument.Collection Then
                e.Effect = DragDropEffects.Link
            End If
        End If
    End Sub
#End Region
#End Region
#Region "IProjectItemView Implementation"
    Public Sub NotifyKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Implements SMME.Interfaces.IProjectItemView.NotifyKeyDown
    End Sub

    Public Sub NotifyKeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Implements SMME.Interfaces.IProjectItemView.NotifyKeyUp
    End Sub

    Public Sub NotifyDeactivate() Implements SMME.Interfaces.IProjectItemView.NotifyDeactivate
    End Sub
#End Region
#Region "Control changes"
    ''' <summary>
    ''' Writes the value to the instrument, then the label shows the instrument's stored value
    ''' rather than the trackbar's.
    ''' </summary>
    Private Sub tbMajorMult_Scroll(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbMajorMult.Scroll
        If Me.IsLoadingInstrument Then
            Me.Instrument.PitchMultMajor = tbMajorMult.Value
        Else
            Me.Instrument.SetPitchMajor(tbMajorMult.Value)
        End If
        If Me.IsLoaded Then
            lblMajorMult.Text = Me.Instrument.PitchMultMajor.ToString
        End If

    End Sub

    Private Sub tbMinorMult_Scroll(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbMinorMult.Scroll
        If Me.IsLoadingInstrument Then
            Me.Instrument.PitchMultMinor = tbMinorMult.Value
        Else
            Me.Instrument.SetPitchMinor(tbMinorMult.Value)
        End If
        If Me.IsLoaded Then
            lblMinorMult.Text = Me.Instrument.PitchMultMinor.ToString
        End If
    End Sub

    ''' <summary>
    ''' Returns before Load so that designer initialisation does not write to an instrument that
    ''' does not exist yet.
    ''' </summary>
    Private Sub chkASDR_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkASDR.CheckedChanged
        If Not Me.IsLoaded Then Return
        If chkASDR.Checked Then
            If Me.IsLoadingInstrument Then
                Me.Instrument.Mode = Instrument.Modes.ADSR
            Else
                Me.Instrument.SetMode(Instrument.Modes.ADSR)
            End If
        Else
            If Me.IsLoadingInstrument Then
                Me.Instrument.Mode = Instrument.Modes.Gain
            Else
                Me.Instrument.SetMode(Instrument.Modes.Gain)
            End If
        End If
        Me.SetEnabledForGainAsdr()
        Me.RefreshEnvelope()
    End Sub
    Private Sub chkASDR_CheckStateChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkASDR.CheckStateChanged

    End Sub
    ''' <summary>
    ''' One handler serves all five gain buttons. When the selection moves, both the button being
    ''' cleared and the button being checked raise CheckedChanged; each run reads the current
    ''' checked state, so both reach the same result.
    ''' </summary>
    Private Sub GainMode_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDirect.CheckedChanged, btnLinInc.CheckedChanged, btnBentInc.CheckedChanged, btnLinDec.CheckedChanged, btnExpDec.CheckedChanged
        If Not Me.IsLoaded Then Return

        If Me.btnDirect.Checked Then
            ' Direct mode uses the trackbar value as is; every other gain mode divides it by 4.
            Me.GainDivisor = 1
            If Me.IsLoadingInstrument Then
                Me.Instrument.GainMode = Instrument.GainModes.Direct
            Else
                Me.Instrument.SetGainMode(Instrument.GainModes.Direct)
            End If
        Else
            Me.GainDivisor = 4
            If btnLinInc.Checked Then
                If Me.IsLoadingInstrument Then
                    Me.Instrument.GainMode = Instrument.GainModes.LinearIncrease
                Else
                    Me.Instrument.SetGainMode(Instrument.GainModes.LinearIncrease)
                End If
            ElseIf btnBentInc.Checked Then
                If Me.IsLoadingInstrument Then
                    Me.Instrument.GainMode = Instrument.GainModes.BentIncrease
                Else
                    Me.Instrument.SetGainMode(Instrument.GainModes.BentIncrease)
                End If
            ElseIf btnLinDec.Checked Then
                If Not Me.IsLoadingInstrument Then
                    Me.Instrument.SetGainMode(Instrument.GainModes.LinearDecrease)
                End If
            ElseIf btnExpDec.Checked Then
                If Me.IsLoadingInstrument Then
                    Me.Instrument.GainMode = Instrument.GainModes.ExponentialDecrease
                Else
                    Me.Instrument.SetGainMode(Instrument.GainModes.ExponentialDecrease)
                End If
            End If
        End If
        ' While loading, tbLevel still shows the previous instrument's level; LoadInstrument sets it
        ' from this instrument next, so the level is only taken from it when the user switches mode.
        If Not Me.IsLoadingInstrument Then
            ' The level is re-scaled on a user mode switch: trackbar 100 gives GainLevel 100 in
            ' Direct mode and Floor(100 / 4) = 25 after switching to a non-Direct mode.
            Me.Instrument.SetGainLevel(CByte(Math.Floor(Me.tbLevel.Value / Me.GainDivisor)))
        End If

        ' Shows the stored level, not the trackbar value.
        Me.lblLevel.Text = Me.Instrument.GainLevel.ToString
        Me.RefreshEnvelope()

    End Sub
    ''' <summary>
    ''' Also raised by the assignment in LoadInstrument, in which case the level goes straight to
    ''' the GainLevel property. Example: trackbar 63 with divisor 4 stores Floor(15.75) = 15.
    ''' </summary>
    Private Sub tbLevel_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbLevel.ValueChanged
        If Me.IsLoadingInstrument Then
            Me.Instrument.GainLevel = CByte(Math.Floor(Me.tbLevel.Value / Me.GainDivisor))
        Else
            Me.Instrument.SetGainLevel(CByte(Math.Floor(Me.tbLevel.Value / Me.GainDivisor)))
        End If
        ' Before Load there is nothing to redraw, so only the stored value is updated.
        If Me.IsLoaded Then
            Me.lblLevel.Text = Me.Instrument.GainLevel.ToString
            Me.RefreshEnvelope()
        End If
    End Sub

    ''' <summary>
    ''' Raised by both user moves and LoadInstrument's assignment; each time, the label and envelope
    ''' curve are updated from the stored attack.
    ''' </summary>
    Private Sub tbAttack_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbAttack.ValueChanged
        If Me.IsLoadingInstrument Then
            Me.Instrument.AdsrAttack = tbAttack.Value
        Else
            Me.Instrument.SetAttack(tbAttack.Value)
        End If
        Me.lblAttack.Text = Me.Instrument.AdsrAttack.ToString
        Me.RefreshEnvelope()
    End Sub

    Private Sub tbDecay_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbDecay.ValueChanged
        If Me.IsLoadingInstrument Then
            Me.Instrument.AdsrDecay = tbDecay.Value
        Else
            Me.Instrument.SetDecay(tbDecay.Value)
        End If
        Me.lblDecay.Text = Me.Instrument.AdsrDecay.ToString
        Me.RefreshEnvelope()
    End Sub

    Private Sub tbSustain_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbSustain.ValueChanged
        If Me.IsLoadingInstrument Then
            Me.Instrument.AdsrSustain = tbSustain.Value
        Else
            Me.Instrument.SetSustain(tbSustain.Value)
        End If
        Me.lblSustain.Text = Me.Instrument.AdsrSustain.ToString
        Me.RefreshEnvelope()
    End Sub

    Private Sub tbRelease_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbRelease.ValueChanged
        If Me.IsLoadingInstrument Then
            Me.Instrument.AdsrRelease = tbRelease.Value
        Else
            Me.Instrument.SetRelease(tbRelease.Value)
        End If
        Me.lblRelease.Text = Me.Instrument.AdsrRelease.ToString
        Me.RefreshEnvelope()
    End Sub

#End Region
#Region "WaveView events"
    ''' <summary>
    ''' Every WaveView notification handled below, apart from WaveClick, is passed to WaveDebugInfo.
    ''' </summary>
    Private Sub WaveView_DataChanged() Handles WaveView.DataChanged
        Me.WaveDebugInfo()
    End Sub

    Private Sub WaveView_Scroll(ByVal sender As Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles WaveView.Scroll
        Me.WaveDebugInfo()
    End Sub

    Private Sub WaveView_ScrollChanged() Handles WaveView.ScrollChanged
        Me.WaveDebugInfo()
    End Sub

    Private Sub WaveView_ScrollValueChanged() Handles WaveView.ScrollValueChanged
        Me.WaveDebugInfo()
    End Sub

    Private Sub WaveView_WaveClick() Handles WaveView.WaveClick

    End Sub

    Private Sub WaveView_WavePaint() Handles WaveView.WavePaint
        Me.WaveDebugInfo()
    End Sub

    Private Sub WaveView_WaveRefresh() Handles WaveView.WaveRefresh
        Me.WaveDebugInfo()
    End Sub

    Private Sub WaveView_ZoomChanged() Handles WaveView.ZoomChanged
        Me.WaveDebugInfo()
    End Sub

#End Region
#Region "PianoKeys events"
    Private Sub Piano_PianoKeyDown(ByVal sender As Object, ByVal e As PianoKeyDownEventArgs) Handles Piano.PianoKeyDown
        ' Velocity is scaled to the 0-255 volume range; CByte rounds half to even, so a velocity
        ' of 0.5 gives 127.5, which becomes 128.
        Dim bytVolume As Byte = CByte(e.Velocity * 255)
        Me.PlayNote(e.Key, bytVolume)
    End Sub

    Private Sub Piano_PianoKeyUp(ByVal sender As Object, ByVal e As PianoKeyUpEventArgs) Handles Piano.PianoKeyUp
        ' Any key release stops playback, whichever key was pressed.
        Me.StopPlayback()
    End Sub
#End Region
#Region "Private Variables"
    Private _Instrument As Instrument
    Private _IsLoadingInstrument As Boolean
    Private _IsLoaded As Boolean
    ''' <summary>
    ''' Holds the instrument passed to LoadInstrument before the Load handler has run; it is cleared
    ''' once that instrument has been loaded.
    ''' </summary>
    Private _InstrumentToLoad As Instrument

    Private _GainControls As Control()
    Private _AdsrControls As Control()
    ''' <summary>
    ''' Set by GainMode_CheckedChanged and read whenever the level trackbar is converted to or from
    ''' GainLevel.
    ''' </summary>
    Private _GainDivisor As Integer
    Private _ReadOnlyMode As Boolean
#End Region
End Class
End Namespace
