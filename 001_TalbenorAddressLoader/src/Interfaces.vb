''' <summary>
''' Contracts for a runnable action and a resettable, result-yielding provider.
''' </summary>
Friend Interface IExecutable
    Sub Execute()
End Interface

Friend Interface IProvider
    Function TryProcess() As Boolean
    Function GetResult() As Object
    Sub Reset()
End Interface
