' Holds one shared WolverineRecDev instance and one Process, both created when the module is first
' used.
Imports System.Diagnostics
Module modVariables
    Public Main As New WolverineRecDev
    Friend ConsoleProcess As New Process

End Module
