' Hinweis auf die Demoversion, wird bei jedem New clsActivate modal angezeigt
Public Class frmDemo

End Class
