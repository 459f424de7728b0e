' Stand-in for the order module's order form (Auftrag.Core.AuftragEdit).
Imports System.Windows.Threading

Public Class AuftragEdit
    ''' <summary>
    ''' The host picks the form's layout by the context and keys; the stand-in has one layout.
    ''' </summary>
    Public Sub New(ds As TORTERIODataSource, context As String, keyName As String, keyValue As String, keyName2 As String, keyValue2 As String, liegID As Integer, objID As Integer, instanceID As Guid)
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Puts the focus in the first field once the form is shown.
    ''' </summary>
    Public Sub SetStartupFocus()
        Dispatcher.BeginInvoke(DispatcherPriority.Loaded, New Action(Sub() txtKurztitel.Focus()))
    End Sub
End Class
