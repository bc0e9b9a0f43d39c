' Declares a module with one public Boolean constant, set to True.
Imports System.Activities
Imports System.Activities.Expressions
Imports System.Activities.Statements

Module CompilationFlags
    Public Const EnableCurrentDirectoryWrapper As Boolean = True
End Module
