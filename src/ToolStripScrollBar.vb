' Hosts a horizontal scroll bar as a tool strip item and re-raises its Scroll event from the host,
' so handlers receive the tool strip item as sender.
Imports System.Windows.Forms


Public Class ToolStripScrollBar
    Inherits ToolStripControlHost

    Public Sub New()
        MyBase.New(New HScrollBar())

    End Sub

    Public ReadOnly Property HScrollBarControl() As HScrollBar
        Get
            Return DirectCast(Control, HScrollBar)
        End Get
    End Property

    ''' <summary>
    ''' The base calls this when hooking the hosted control, so the handler is attached to the
    ''' scroll bar passed in.
    ''' </summary>
    Protected Overrides Sub OnSubscribeControlEvents(ByVal c As Control)
        MyBase.OnSubscribeControlEvents(c)
        ' Cast the base Control.Control object to the concrete type and subscribe the Scroll event.
        Dim hs As HScrollBar = DirectCast(c, HScrollBar)
        AddHandler hs.Scroll, New ScrollEventHandler(AddressOf HandleScroll)
    End Sub

    Public Event Scroll As ScrollEventHandler

    Private Sub HandleScroll(ByVal sender As Object, ByVal e As ScrollEventArgs)
        RaiseEvent Scroll(Me, e)
    End Sub

End Class
