Public Interface IGreeting
    Function Greet() As String
End Interface

Public Class Greeting
    Implements IGreeting

    Public Function Greet() As String Implements IGreeting.Greet
        Return "Hello from a plug-in"
    End Function
End Class
