' Stand-in for the host program's date-range dialog (TORTERIO.PlugInLib.FDate).
Namespace PlugInLib
    Public Class FDate
    End Class
End Namespace
