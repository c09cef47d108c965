' Declares the application class, which has no code-behind members of its own.
Imports System.Windows

Class Application

End Class
