''' <summary>
''' Service exposing a rules path string and an untyped enumerable of rules, plus inherited
''' validation messages.
''' </summary>
Public Interface IDependencyService
    Inherits IService
    Inherits IValidationMessagesProvider

    ReadOnly Property RulesPath As String
    ReadOnly Property Rules As System.Collections.IEnumerable

End Interface
