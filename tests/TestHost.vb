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

    ''' <summary>A host with a new model file open; each window the add-in opens is answered with OK.</summary>
    Public Function OpenNewModel() As Host
        DialogDriver.Values.Clear()
        DialogDriver.Seen.Clear()
        DialogDriver.Hook = Nothing
        DialogDriver.Confirm = True
        DialogDriver.Delay = 0
        Dim host As New Host
        host.Open(IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".eadb"))
        Return host
    End Function
End Module
