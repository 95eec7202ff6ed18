' Shows a ticket in three ordered steps: it presents the model at hand, awaits a synchronization
' that may return a newer model, then commits the synchronized model, or the original when
' synchronization returns Nothing. All four arguments are checked first, so nothing is presented
' when any is missing.
Imports ZaldaTor.Core

Public NotInheritable Class ZaldaTorTicketPresentationSequence

    Private Sub New()
    End Sub

    Public Shared Async Function PresentThenSynchronizeAsync(
        model As ZaldaTorTicketDetailsViewModel,
        present As Action(Of ZaldaTorTicketDetailsViewModel),
        synchronize As Func(Of ZaldaTorTicketDetailsViewModel, Task(Of ZaldaTorTicketDetailsViewModel)),
        commitSynchronizedState As Action(Of ZaldaTorTicketDetailsViewModel)) As Task

        If model Is Nothing Then Throw New ArgumentNullException(NameOf(model))
        If present Is Nothing Then Throw New ArgumentNullException(NameOf(present))
        If synchronize Is Nothing Then Throw New ArgumentNullException(NameOf(synchronize))
        If commitSynchronizedState Is Nothing Then Throw New ArgumentNullException(NameOf(commitSynchronizedState))

        present(model)
        ' If synchronize throws, the exception propagates and commitSynchronizedState is not
        ' called, so only the presented state remains.
        Dim synchronized As ZaldaTorTicketDetailsViewModel = Await synchronize(model)
        commitSynchronizedState(If(synchronized, model))
    End Function

End Class
