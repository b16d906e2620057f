''' <summary>
''' Notification mode left for the buffer-full state once the priority choice is removed (the list then holds
''' broadcast only).
''' </summary>
Friend Enum eBFNotifMode
    NOTIF_LOSSY = eNotificationMode.Broadcast
End Enum

''' <summary>
''' Notification mode left for the periodic-offload state once the priority choice is removed.
''' </summary>
Friend Enum ePONotifMode
    NOTIF_PER_PERIODIC_NOTIF = eNotificationMode.Broadcast
End Enum
