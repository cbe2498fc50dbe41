''' <summary>
''' Signature for a callback that takes no arguments and returns a Boolean.
''' </summary>
Public Delegate Function DelegateParameterlessBooleanFunction() As Boolean
