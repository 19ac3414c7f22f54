' Keeps a data-driven range for a set of values, plus an optional user range, and reports which
' one to display. AddingValue widens the automatic range. SetUserMax and SetUserMin switch to the
' user range, SetToAuto switches back, and every change sets ViewChanges.
#Region "Imports"

Imports Microsoft.Xna.Framework.Graphics

#End Region

Friend Class MaxAndMinClass
    ''' <summary>
    ''' Starts inverted so the first AddingValue sets both ends to that value; adding 3 then -1
    ''' gives AutoMax 3 and AutoMin -1. Before any value, DisplayMax is below DisplayMin.
    ''' </summary>
    Private _AutoMax As Double = Double.MinValue
    Private _AutoMin As Double = Double.MaxValue
    Private AutoMode As Boolean = True
    Private UserMax As Double
    Private UserMin As Double
    ''' <summary>
    ''' Set by range changes; nothing in this class clears it.
    ''' </summary>
    Public ViewChanges As Boolean
    Public Function DeepCopy() As MaxAndMinClass

        Dim copy As MaxAndMinClass

        copy = New MaxAndMinClass
        copy._AutoMax = Me._AutoMax
        copy._AutoMin = Me._AutoMin
        copy.AutoMode = Me.AutoMode
        copy.UserMax = Me.UserMax
        copy.UserMin = Me.UserMin
        copy.ViewChanges = Me.ViewChanges

        Return copy

    End Function


    Public ReadOnly Property AutoMax() As Double
        Get
            Return _AutoMax
        End Get
    End Property

    Public ReadOnly Property AutoMin() As Double
        Get
            Return _AutoMin
        End Get
    End Property

    Public ReadOnly Property DisplayMax() As Double
        Get
            If AutoMode Then
                Return _AutoMax
            Else
                Return UserMax
            End If
        End Get
    End Property

    Public ReadOnly Property DisplayMin() As Double
        Get
            If AutoMode Then
                Return _AutoMin
            Else
                Return UserMin
            End If
        End Get
    End Property

    Public ReadOnly Property Automatic() As Boolean
        Get
            Return AutoMode
        End Get
    End Property

    Public Sub SetToAuto()

        If AutoMode = False Then
            ViewChanges = True
        End If

        AutoMode = True

    End Sub

    Public Sub SetUserMax(ByVal newMax As Double)

        ViewChanges = True
        If AutoMode Then
            ' Leaving auto mode copies the other end from the automatic range, so setting only the
            ' maximum leaves the displayed minimum unchanged.
            UserMin = _AutoMin
            AutoMode = False
        End If
        UserMax = newMax

    End Sub

    Public Sub SetUserMin(ByVal newMin As Double)

        ViewChanges = True
        If AutoMode Then
            UserMax = _AutoMax
            AutoMode = False
        End If
        UserMin = newMin

    End Sub

    Public Sub AddingValue(ByVal value As Double)
        ViewChanges = True
        ' The automatic range keeps growing in user mode too, so SetToAuto shows every value
        ' added.
        _AutoMax = Math.Max(_AutoMax, value)
        _AutoMin = Math.Min(_AutoMin, value)
    End Sub

End Class
