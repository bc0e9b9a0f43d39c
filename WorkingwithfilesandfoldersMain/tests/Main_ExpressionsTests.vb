''' <summary>
''' Tests the compiled expression root the way a workflow host would use it: CanExecuteExpression
''' turns a text and the visible names into an id, GetRequiredLocations gives the order in which
''' locations must be supplied, and InvokeExpression computes the value from them. The cases cover
''' the built folder paths, the test on file names, and the texts the root declines.
''' </summary>
Public Class Main_ExpressionsTests
    ''' <summary>
    ''' The constructor ignores its activity, so Nothing is enough here.
    ''' </summary>
    Private Shared ReadOnly Root As New Main_Expressions(Nothing)

    Private Shared Function Visible(ParamArray names As String()) As IList(Of LocationReference)
        Return New List(Of LocationReference)(names.Select(Function(name) New Variable(Of Object) With {.Name = name}))
    End Function

    ''' <summary>Evaluates a value text through the root, with the locations it asks for filled from the given pairs.</summary>
    Private Shared Function Evaluate(text As String, ParamArray values As (Name As String, Value As Object)()) As Object
        Dim id As Integer
        Assert.True(Root.CanExecuteExpression(text, False, Visible(values.Select(Function(v) v.Name).ToArray()), id))
        ' Locations follow GetRequiredLocations' order because InvokeExpression pairs them with
        ' names by index; a required name missing from values makes First throw.
        Dim locations = Root.GetRequiredLocations(id).Select(Function(name) New Location With {.Value = values.First(Function(v) v.Name = name).Value})
        Return Root.InvokeExpression(id, locations.ToList())
    End Function

    <Fact>
    Public Sub BuildsTheFoldersBesideTheZipAndTheNewNameOfAContract()
        Dim zip As New IO.FileInfo(IO.Path.Combine("in", "Acme.2024.zip"))
        ' Name "Acme.2024.zip" (13 characters) minus Extension ".zip" (4) keeps the first 9,
        ' "Acme.2024", so only the last dot is stripped.
        Assert.Equal("in\Acme.2024", CStr(Evaluate("InputFolderPath + ""\"" + InputFileInfo.Name.Substring(0, InputFileInfo.Name.Length-InputFileInfo.Extension.ToString.Length)",
                                              ("InputFolderPath", "in"), ("InputFileInfo", zip))))
        Assert.Equal("in\Contracts", CStr(Evaluate("InputFolderPath + ""\Contracts""", ("InputFolderPath", "in"))))
        ' Directory.Name is the parent folder, joined to the file name with a space.
        Assert.Equal("in\Contracts\Globex Contract 7.pdf", CStr(Evaluate("ContractsFolderPath + ""\"" + CurrentFile.Directory.Name + "" "" + CurrentFile.Name",
                                                                   ("ContractsFolderPath", "in\Contracts"), ("CurrentFile", New IO.FileInfo(IO.Path.Combine("Globex", "Contract 7.pdf"))))))
    End Sub

    <Fact>
    Public Sub TakesOnlyPdfsNamedContractAndMakesContractsOnlyWhenMissing()
        Assert.True(Evaluate("CurrentFile.Name.Contains(""Contract"")", ("CurrentFile", New IO.FileInfo("Globex Contract.pdf"))))
        Assert.False(Evaluate("CurrentFile.Name.Contains(""Contract"")", ("CurrentFile", New IO.FileInfo("Acme Invoice.pdf"))))
        Assert.False(Evaluate("Not FolderExists", ("FolderExists", True)))
    End Sub

    <Fact>
    Public Sub DeclinesWhatItCannotEvaluate()
        Dim id As Integer
        ' The root holds no such text.
        Assert.False(Root.CanExecuteExpression("InputFilePath.Length", False, Visible("InputFilePath"), id))
        ' The text is held only as a value, not a reference.
        Assert.False(Root.CanExecuteExpression("CurrentFile.FullName", True, Visible("CurrentFile"), id))
        ' Its required location, CurrentFile, is not visible.
        Assert.False(Root.CanExecuteExpression("CurrentFile.FullName", False, Visible("CurrentIndex"), id))
    End Sub
End Class
