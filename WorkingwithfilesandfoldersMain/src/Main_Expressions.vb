Namespace Global.Working_with_files_and_folders.CompiledExpressions
    ''' <summary>
    ''' The compiled expression root of Main: each VB expression text of its implementation, in the form it is
    ''' used there, with the names of the locations it reads and that same text as code. The id of an
    ''' expression is its place in the list.
    ''' </summary>
    Public Class Main_Expressions
        Implements ICompiledExpressionRoot

        Private Class Expression
            Public Text As String
            Public IsReference As Boolean
            Public Names As String()
            Public Compute As Func(Of Dictionary(Of String, Object), Object)
        End Class

        Private Shared ReadOnly Expressions As Expression() = {
            Reference("InputFilePath"),
            Value("InputFilePath", {"InputFilePath"}, Function(v) v!InputFilePath),
            Reference("InputFileInfo"),
            Reference("InputFolderPath"),
            Value("InputFileInfo.Directory.ToString", {"InputFileInfo"}, Function(v) v!InputFileInfo.Directory.ToString),
            Reference("ExtractedFolderPath"),
            Value("InputFolderPath + ""\"" + InputFileInfo.Name.Substring(0, InputFileInfo.Name.Length-InputFileInfo.Extension.ToString.Length)",
                  {"InputFolderPath", "InputFileInfo"},
                  Function(v) v!InputFolderPath + "\" + v!InputFileInfo.Name.Substring(0, v!InputFileInfo.Name.Length - v!InputFileInfo.Extension.ToString.Length)),
            Reference("ContractsFolderPath"),
            Value("InputFolderPath + ""\Contracts""", {"InputFolderPath"}, Function(v) v!InputFolderPath + "\Contracts"),
            Value("ExtractedFolderPath", {"ExtractedFolderPath"}, Function(v) v!ExtractedFolderPath),
            Reference("FolderExists"),
            Value("ContractsFolderPath", {"ContractsFolderPath"}, Function(v) v!ContractsFolderPath),
            Value("Not FolderExists", {"FolderExists"}, Function(v) Not v!FolderExists),
            Value("CurrentFile.Name.Contains(""Contract"")", {"CurrentFile"}, Function(v) v!CurrentFile.Name.Contains("Contract")),
            Value("CurrentFile.FullName", {"CurrentFile"}, Function(v) v!CurrentFile.FullName),
            Value("ContractsFolderPath + ""\"" + CurrentFile.Directory.Name + "" "" + CurrentFile.Name",
                  {"ContractsFolderPath", "CurrentFile"},
                  Function(v) v!ContractsFolderPath + "\" + v!CurrentFile.Directory.Name + " " + v!CurrentFile.Name)
        }

        ''' <summary>The root serves the implementation of the activity it is given.</summary>
        Public Sub New(activity As System.Activities.Activity)
        End Sub

        Private Shared Function Value(text As String, names As String(), compute As Func(Of Dictionary(Of String, Object), Object)) As Expression
            Return New Expression With {.Text = text, .Names = names, .Compute = compute}
        End Function

        Private Shared Function Reference(name As String) As Expression
            Return New Expression With {.Text = name, .IsReference = True, .Names = {name}}
        End Function

        ''' <summary>Declines a text it doesn't hold, the other form of a text it holds, and a text that reads a location not visible.</summary>
        Public Function CanExecuteExpression(expressionText As String, isReference As Boolean, locations As IList(Of LocationReference), ByRef expressionId As Integer) As Boolean Implements ICompiledExpressionRoot.CanExecuteExpression
            Dim visible = locations.Select(Function(location) location.Name).ToList()
            expressionId = Array.FindIndex(Expressions, Function(e) e.Text = expressionText AndAlso e.IsReference = isReference AndAlso e.Names.All(AddressOf visible.Contains))
            Return expressionId >= 0
        End Function

        Public Function GetRequiredLocations(expressionId As Integer) As IList(Of String) Implements ICompiledExpressionRoot.GetRequiredLocations
            Return Expressions(expressionId).Names
        End Function

        ''' <summary>A value is computed over the locations in the order that GetRequiredLocations names them; a reference gives back its location.</summary>
        Public Function InvokeExpression(expressionId As Integer, locations As IList(Of Location)) As Object Implements ICompiledExpressionRoot.InvokeExpression
            Dim expression = Expressions(expressionId)
            If expression.IsReference Then Return locations(0)
            Return expression.Compute(Enumerable.Range(0, locations.Count).ToDictionary(Function(i) expression.Names(i), Function(i) locations(i).Value))
        End Function
    End Class
End Namespace
