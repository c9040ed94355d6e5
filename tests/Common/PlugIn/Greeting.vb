''' <summary>
''' Gives a plug-in assembly with one concrete IGreeting class, plus an abstract base and a derived
''' interface that the plug-in search must pass over.
''' </summary>
Public Interface IGreeting
    Function Greet() As String
End Interface

Public MustInherit Class GreetingBase
    Implements IGreeting
    Public MustOverride Function Greet() As String Implements IGreeting.Greet
End Class

Public Interface IPoliteGreeting
    Inherits IGreeting
End Interface

Public Class Greeting
    Implements IGreeting

    Public Function Greet() As String Implements IGreeting.Greet
        Return "Hello from a plug-in"
    End Function
End Class
