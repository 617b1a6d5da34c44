''' <summary>
''' Scrolls one line of text across a keypad display of a fixed width, one frame per refresh-timer
''' tick. The text is held for StartTicks, moved ScrollStep characters every TicksPerStep ticks
''' until its end shows, held for EndTicks, then ScrollComplete is raised and it starts again.
''' Text that fits, or any text when Scroll is False (the display scrolls or cuts it itself), is
''' shown whole and completes after StartTicks + EndTicks.
''' </summary>
Public Class ScrollDisplayMessage
    Public Shared Event ScrollComplete(ByVal sender As Object, ByVal e As System.EventArgs)

    Public Tag As Object

    Private _Scroll As Boolean
    Private _Text As String = ""
    Private _Width As Integer
    Private _ScrollStep As Integer
    Private _TicksPerStep As Integer
    Private _StartTicks As Integer
    Private _EndTicks As Integer

    Private _State As ScrollMessageEnum
    Private _Position As Integer
    Private _Ticks As Integer
    Private _LastFrame As String = Nothing
    Private _TextChanged As Boolean

    Public Sub New(ByVal Scroll As Boolean, ByVal Text As String, ByVal Width As Integer, ByVal ScrollStep As Integer, ByVal TicksPerStep As Integer, ByVal StartTicks As Integer, ByVal EndTicks As Integer)
        _Scroll = Scroll
        _Width = Math.Max(1, Width)
        _ScrollStep = Math.Max(1, ScrollStep)
        _TicksPerStep = Math.Max(1, TicksPerStep)
        _StartTicks = StartTicks
        _EndTicks = EndTicks
        Me.Text = Text
    End Sub

    ''' <summary>
    ''' Setting the text starts it again from the beginning, even when it is the same text.
    ''' </summary>
    Public Property Text() As String
        Get
            Return _Text
        End Get
        Set(ByVal value As String)
            If value Is Nothing Then value = ""
            _Text = value
            _Position = 0
            _Ticks = 0
            If _Scroll Then
                _State = ScrollMessageEnum.Start
            Else
                _State = ScrollMessageEnum.AutoScroll
            End If
        End Set
    End Property

    ''' <summary>
    ''' True when the frame returned by the last Next differs from the one before it.
    ''' </summary>
    Public ReadOnly Property TextChanged() As Boolean
        Get
            Return _TextChanged
        End Get
    End Property

    ''' <summary>
    ''' Returns the frame to show for this tick.
    ''' </summary>
    Public Function [Next]() As String
        Dim frame As String
        Dim completed As Boolean = False

        _Ticks += 1
        If _State = ScrollMessageEnum.AutoScroll OrElse _Text.Length <= _Width Then
            frame = If(_State = ScrollMessageEnum.AutoScroll, _Text, _Text.PadRight(_Width))
            If _Ticks >= _StartTicks + _EndTicks Then
                _Ticks = 0
                completed = True
            End If
        Else
            Select Case _State
                Case ScrollMessageEnum.Start
                    If _Ticks >= _StartTicks Then
                        _State = ScrollMessageEnum.Scroll
                        _Ticks = 0
                    End If
                Case ScrollMessageEnum.Scroll
                    If _Ticks >= _TicksPerStep Then
                        _Ticks = 0
                        _Position = Math.Min(_Position + _ScrollStep, _Text.Length - _Width)
                        If _Position = _Text.Length - _Width Then _State = ScrollMessageEnum.FinishedScroll
                    End If
                Case ScrollMessageEnum.FinishedScroll
                    If _Ticks >= _EndTicks Then
                        _State = ScrollMessageEnum.Final
                    End If
            End Select
            frame = _Text.Substring(_Position, _Width)
            If _State = ScrollMessageEnum.Final Then
                _State = ScrollMessageEnum.Start
                _Position = 0
                _Ticks = 0
                completed = True
            End If
        End If

        _TextChanged = (frame <> _LastFrame)
        _LastFrame = frame
        If completed Then RaiseEvent ScrollComplete(Me, System.EventArgs.Empty)
        Return frame
    End Function
End Class
