' Extends the standard ProgressBar so its state and value also show on the native bar and, from
' Windows 7 (version 6.1) on, on the owning form's taskbar button through ITaskbarList3. Setting
' State calls ChangeState, which updates the bar style, passes the state to the taskbar and raises
' StateChanged. Setting Value, Minimum or Maximum passes the position, measured from Minimum, to
' the taskbar. The state is reapplied whenever the control receives message &HF, and taskbar calls
' are skipped when the bar has no parent form.
Imports Install.Core
Imports Install.Core.NativeTypes

''' <summary>
''' Extended Progressbar, Supports the W7 Status Bar
''' </summary>
Friend NotInheritable Class ProgressBarEx
    Inherits ProgressBar

    Friend Delegate Sub StateChangedHandler(ByVal source As Object, ByVal State As vState)
    ''' <summary>
    ''' ChangeState casts these values straight to TBPFLAG, so each must equal the matching taskbar
    ''' progress flag.
    ''' </summary>
    Friend Enum vState
        Marquee = 1
        Normal = 2
        [Error] = 4
        Paused = 8
    End Enum

    Friend Event StateChanged As StateChangedHandler

    ''' <summary>
    ''' Stored state; the State getter reports it only on version 6 and later, and returns Normal
    ''' otherwise.
    ''' </summary>
    Private _State As vState = vState.Normal
    Private _W7TrayStatus As Boolean = True
    Private _TaskbarList As ITaskbarList3

#Region "Properties"
    Friend Property State() As vState
        Get
            If System.Environment.OSVersion.Version.Major < 6 Then Return vState.Normal
            Return _State
        End Get
        Set(ByVal value As vState)
            _State = value
            Me.ChangeState(_State)
        End Set
    End Property

    Friend Property W7TrayStatus() As Boolean
        Get
            Return _W7TrayStatus
        End Get
        Set(ByVal value As Boolean)
            _W7TrayStatus = value
        End Set
    End Property

    Friend Shadows Property Minimum() As Integer
        Get
            Return MyBase.Minimum
        End Get
        Set(ByVal value As Integer)
            MyBase.Minimum = value
            ' The taskbar is given progress relative to Minimum: Minimum 20, Maximum 120 and Value
            ' 70 send 50 of 100.
            Me.SetProgressValue(CULng(Me.Value - Me.Minimum), CULng(Me.Maximum - Me.Minimum))
        End Set
    End Property

    Friend Shadows Property Maximum() As Integer
        Get
            Return MyBase.Maximum
        End Get
        Set(ByVal value As Integer)
            MyBase.Maximum = value
            Me.SetProgressValue(CULng(Me.Value - Me.Minimum), CULng(Me.Maximum - Me.Minimum))
        End Set
    End Property

    Friend Shadows Property Value() As Integer
        Get
            Return MyBase.Value
        End Get
        Set(ByVal value As Integer)
            MyBase.Value = value
            Me.SetProgressValue(CULng(Me.Value - Me.Minimum), CULng(Me.Maximum - Me.Minimum))
        End Set
    End Property

    ''' <summary>
    ''' Creates the COM taskbar object on first use and reuses it afterward.
    ''' </summary>
    Private ReadOnly Property TaskbarList() As ITaskbarList3
        Get
            If _TaskbarList Is Nothing Then
                SyncLock GetType(ProgressBarEx)
                    _TaskbarList = New CTaskbarList
                End SyncLock
            End If
            Return _TaskbarList
        End Get
    End Property
#End Region

    ''' <summary>
    ''' Below version 6 nothing is changed. Marquee and Normal send 1, Paused sends 3 and Error
    ''' sends 2 with message &amp;H410, then set the matching bar style. The taskbar is updated only
    ''' on 6.1 and later.
    ''' </summary>
    Private Sub ChangeState(ByVal State As vState)
        If System.Environment.OSVersion.Version.Major < 6 Then Exit Sub
        Select Case State
            Case vState.Marquee
                NativeMethods.SendMessage(Me.Handle, &H410, 1, 0)
                Me.Style = ProgressBarStyle.Marquee
            Case vState.Normal
                NativeMethods.SendMessage(Me.Handle, &H410, 1, 0)
                Me.Style = ProgressBarStyle.Blocks
            Case vState.Paused
                NativeMethods.SendMessage(Me.Handle, &H410, 3, 0)
                Me.Style = ProgressBarStyle.Blocks
            Case vState.Error
                NativeMethods.SendMessage(Me.Handle, &H410, 2, 0)
                Me.Style = ProgressBarStyle.Blocks
        End Select
        If System.Environment.OSVersion.Version >= New Version(6, 1) Then
            Me.SetProgressState(CType(State, TBPFLAG))
        End If
        RaiseEvent StateChanged(Me, State)
    End Sub

    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        ' The state is reapplied before base handling of this message so the chosen look survives
        ' redraws; each reapplication also raises StateChanged.
        If m.Msg = &HF Then
            Me.ChangeState(_State)
        End If
        MyBase.WndProc(m)
    End Sub

    Friend Sub SetProgressState(ByVal state As TBPFLAG)
        If System.Environment.OSVersion.Platform <> PlatformID.Win32NT Then Exit Sub
        If System.Environment.OSVersion.Version.Major < 6 Then Exit Sub
        If System.Environment.OSVersion.Version.Major = 6 AndAlso System.Environment.OSVersion.Version.Minor < 1 Then Exit Sub
        Dim f As Form = FindForm()
        If f Is Nothing Then Exit Sub
        Me.TaskbarList.SetProgressState(f.Handle, state)
        If _State = vState.Marquee Then Exit Sub
        ' Assigning Value to itself goes through the shadowed setter and resends the position to
        ' the taskbar after a state change, which is skipped in marquee because the taskbar shows
        ' no position then.
        Me.Value = Me.Value 'Reset Indicators
    End Sub

    Friend Sub SetProgressValue(ByVal current As ULong, ByVal maximum As ULong)
        If System.Environment.OSVersion.Platform <> PlatformID.Win32NT Then Exit Sub
        If System.Environment.OSVersion.Version.Major < 6 Then Exit Sub
        If System.Environment.OSVersion.Version.Major = 6 AndAlso System.Environment.OSVersion.Version.Minor < 1 Then Exit Sub
        ' In marquee state the position is not sent, so the taskbar keeps its indeterminate
        ' display.
        If _State = vState.Marquee Then Exit Sub
        Dim f As Form = FindForm()
        If f Is Nothing Then Exit Sub
        Me.TaskbarList.SetProgressValue(f.Handle, current, maximum)
    End Sub

End Class
