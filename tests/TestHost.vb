Imports System.Collections.Concurrent
Imports System.Threading
Imports Example

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Runs each test on one UI thread, as the host runs its add-in, on a model file of its own.
''' </summary>
Public Module TestHost
    Private ReadOnly work As New BlockingCollection(Of Action)
    Private uiThread As Thread

    Public Sub OnUi(body As Action)
        If uiThread Is Nothing Then
            uiThread = New Thread(Sub()
                                      For Each item In work.GetConsumingEnumerable()
                                          item()
                                      Next
                                  End Sub)
            uiThread.IsBackground = True
            uiThread.SetApartmentState(ApartmentState.STA)
            uiThread.Start()
        End If
        Dim failure As Exception = Nothing
        Using done As New ManualResetEventSlim
            work.Add(Sub()
                         Try
                             body()
                         Catch ex As Exception
                             failure = ex
                         Finally
                             done.Set()
                         End Try
                     End Sub)
            done.Wait()
        End Using
        If failure IsNot Nothing Then Throw New Exception(failure.Message, failure)
    End Sub

    ''' <summary>
    ''' A host with a new model file open, in the mode chosen in the mode dialog (modelling unless
    ''' drawing is asked for); each window the add-in opens is answered with OK.
    ''' </summary>
    Public Function OpenNewModel(Optional drawing As Boolean = False) As Host
        DialogDriver.Seen.Clear()
        DialogDriver.Hook = Nothing
        DialogDriver.Confirm = True
        DialogDriver.Delay = 0
        Answer(If(drawing, "RadioButtonDrawing", "RadioButtonModeling"), "True")
        Dim host As New Host
        host.Open(IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".eadb"))
        DialogDriver.Values.Clear()
        Return host
    End Function

    ''' <summary>A new model with a diagram of this kind open, in a package of its own.</summary>
    Public Function ModelWithDiagram(drawing As Boolean, Optional kind As String = "SRSD") As Host
        Dim host = OpenNewModel(drawing)
        host.AddDiagram(kind, "Spec", host.AddPackage("Safety", 0).PackageID)
        Return host
    End Function

    ''' <summary>The value of the element's tag of this name, or Nothing when it has none.</summary>
    Public Function Tag(host As Host, id As Integer, name As String) As String
        Dim found As EA.TaggedValue = CType(host.Repository.GetElementByID(id).TaggedValues.GetByName(name), EA.TaggedValue)
        Return If(found Is Nothing, Nothing, found.Value)
    End Function

    ''' <summary>Fills the next windows as a user would: each named control, label, tree or grid row gets its value.</summary>
    Public Sub Answer(ParamArray pairs() As String)
        DialogDriver.Values.Clear()
        For i As Integer = 0 To pairs.Length - 1 Step 2
            DialogDriver.Values.Add(New KeyValuePair(Of String, String)(pairs(i), pairs(i + 1)))
        Next
    End Sub

    ''' <summary>The first column of each row the query returns from the host's model file.</summary>
    Public Function Column(host As Host, sql As String) As List(Of String)
        Dim xml As String = host.Repository.SQLQuery(sql)
        If Not xml.Contains("<Row>") Then Return New List(Of String)
        Return XDocument.Parse(xml).Descendants("Row").Select(Function(r) r.Elements().First().Value).ToList()
    End Function
End Module
