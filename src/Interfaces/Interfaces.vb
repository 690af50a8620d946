Namespace Interfaces

    ''' <summary>
    ''' A view that frmSmme shows for the selected project item.
    ''' </summary>
    Public Interface IProjectItemView
        ''' <summary>
        ''' Typed as the ProjectItem base, so a view can expose any derived item kind, such as an
        ''' Instrument.
        ''' </summary>
        ReadOnly Property ActiveItem As Project.ProjectItem
        Sub RefreshItemData()
        Sub NotifyKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
        Sub NotifyKeyUp(ByVal sender As Object, ByVal e As KeyEventArgs)
        Sub NotifyDeactivate()
    End Interface

    Public Interface IKeyProcessor
        ''' <summary>
        ''' Keys is the Windows Forms value that can combine a key code with Control, Shift and Alt
        ''' modifier flags.
        ''' </summary>
        Function ProcessKeys(ByVal Keys As Keys) As Boolean
        Sub OnKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
        Sub OnKeyUp(ByVal sender As Object, ByVal e As KeyEventArgs)
    End Interface

    Public Interface IChangeNotifier
        Sub RegisterForNotification(ByVal Listener As IChangeListener)
        Sub UnregisterForNotification(ByVal Listener As IChangeListener)
    End Interface

    Public Interface IChangeListener
        ''' <summary>
        ''' The sender is typed as the notifier, so a listener registered with several notifiers can
        ''' tell which one changed.
        ''' </summary>
        Sub NotifyChange(ByVal sender As IChangeNotifier)
    End Interface

    Public Interface IDualIdentifiable
        Property DualIdentifier As Integer
    End Interface

End Namespace
