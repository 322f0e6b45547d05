' Holds the device list, thread utility and host definition objects as WithEvents fields, so
' FrmMain's methods can handle their events with Handles clauses.
Partial Class FrmMain
    Inherits System.Windows.Forms.Form

    Private WithEvents MobjControllerList As FrmDeviceList
    Private WithEvents MobjThreadUtils As clsThreadUtils
    Private WithEvents FrmHostDefinition As FrmHostDefinition
End Class
