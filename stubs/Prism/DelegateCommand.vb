' Stand-in for Prism 4's Microsoft.Practices.Prism.Commands.DelegateCommand(Of T), which NuGet does
' not serve: an ICommand that calls the given delegates.
Imports System.Windows.Input

Namespace Microsoft.Practices.Prism.Commands
    Public Class DelegateCommand(Of T)
        Implements ICommand

        Private ReadOnly m_Execute As Action(Of T)
        Private ReadOnly m_CanExecute As Func(Of T, Boolean)

        Public Sub New(execute As Action(Of T))
            Me.New(execute, Function(parameter As T) True)
        End Sub

        ''' <summary>
        ''' Neither delegate is checked for Nothing here, unlike Prism, which throws
        ''' ArgumentNullException when either is null.
        ''' </summary>
        Public Sub New(execute As Action(Of T), canExecute As Func(Of T, Boolean))
            m_Execute = execute
            m_CanExecute = canExecute
        End Sub

        Public Event CanExecuteChanged As EventHandler Implements ICommand.CanExecuteChanged

        Public Sub Execute(parameter As T)
            m_Execute(parameter)
        End Sub

        Public Function CanExecute(parameter As T) As Boolean
            Return m_CanExecute(parameter)
        End Function

        Public Sub RaiseCanExecuteChanged()
            RaiseEvent CanExecuteChanged(Me, EventArgs.Empty)
        End Sub

        Private Sub ExecuteCommand(parameter As Object) Implements ICommand.Execute
            Execute(DirectCast(parameter, T))
        End Sub

        Private Function CanExecuteCommand(parameter As Object) As Boolean Implements ICommand.CanExecute
            Return CanExecute(DirectCast(parameter, T))
        End Function
    End Class
End Namespace
