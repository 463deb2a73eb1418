Imports Example

Public Class ExampleTests
    ''' <summary>
    ''' Each xUnit test gets its own class instance and therefore its own temporary .eadb path, so
    ''' tests never share a model file.
    ''' </summary>
    Private model As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".eadb")

    Private Function Run(ParamArray args() As String) As Integer
        ' Driver state is reset before each command, so hooks, answers, confirmation and delay
        ' from earlier runs cannot affect it.
        DialogDriver.Values.Clear()
        DialogDriver.Hook = Nothing
        DialogDriver.Confirm = False
        DialogDriver.Delay = 0
        ' The model path is always passed first, followed by the command line.
        Return Program.Main({model}.Concat(args).ToArray())
    End Function

    ''' <summary>The start, run as the README runs it: a model made from nothing through user actions.</summary>
    <Fact>
    Public Sub ExampleMakesAModelFromNothing()
        OnUi(Sub()
                 ' Only the first command's exit code is checked; the later IDs assume the objects
                 ' these earlier commands created in the new model.
                 Assert.Equal(0, Run("add-package", "Safety", "--set", "RadioButtonModeling=True", "--ok"))
                 Run("add-diagram", "MELLANEX", "Types", "--package", "2")
                 Run("add-element", "Requirement", "FSR", "Brake on request", "--diagram", "1")
                 Run("dblclick-element", "2", "--set", "TextBoxID=FSR-1", "--ok", "--diagram", "1")

                 ' A separate repository opens the file, so the checks see what the commands wrote
                 ' to disk.
                 Dim repository As New EA.Repository
                 repository.OpenFile(model)
                 Dim requirement As EA.Element = repository.GetElementByID(2)
                 Assert.Equal("Brake on request", requirement.Name)
                 Assert.Equal("FSR", requirement.Stereotype)
                 Assert.Equal("FSR-1", CType(requirement.TaggedValues.GetByName("ID"), EA.TaggedValue).Value)
                 Assert.Equal("MELLANEX::MELLANEX", repository.GetDiagramByID(1).MetaType)
                 repository.CloseFile()
             End Sub)
    End Sub
End Class
