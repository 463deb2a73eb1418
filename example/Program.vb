Namespace Example
    ''' <summary>
    ''' Starts the add-in as its host does, on a model file, and performs one user action:
    '''   Example MODEL ACTION [ARGUMENTS] [OPTIONS]
    ''' </summary>
    Public Module Program
        ''' <summary>
        ''' Printed, with exit code 2, when fewer than two words are given or an action is unknown.
        ''' </summary>
        Private Const Usage As String =
"Usage: Example MODEL ACTION [ARGUMENTS] [OPTIONS]
Actions:
  list                                   packages, diagrams, elements and connectors with their IDs
  menus                                  the add-in's menus with their enabled states
  menu CAPTION                           click a main or diagram menu item
  add-package NAME                       new package (under --package, else the model root)
  add-diagram KIND NAME                  new MELLANEX::KIND diagram in --package, then open it
  add-element TYPE STEREOTYPE NAME [X Y] new element on the current diagram
  add-connector TYPE STEREOTYPE CLIENT SUPPLIER
  drop ELEMENT X Y [DROPPED-ON]          drag an element from the tree onto the current diagram
  dblclick-element ID | dblclick-connector ID
  open-diagram ID | modify-diagram ID | close-diagram ID
  delete-object ELEMENT | delete-connector ID
  output-dblclick LINE                   double-click a line of the output tab (0-based)
  select ELEMENT                         select the element's object on the current diagram
  wait MS                                let time pass before the next action
Actions joined by + run one after the other in one session (the output tab lasts a session).
The current diagram's filter and selection, when set, are printed at the end.
Options:
  --diagram ID     the current (open) diagram     --select ID,ID   objects selected on it
  --connector ID   the connector selected on it   --package ID     the package selected in the tree
  --set NAME=VALUE fill a control, tab or grid row of the windows the add-in opens (repeatable);
                   in a docked window a button so named is clicked
  --ok             answer each window with OK after filling it; --wait MS keeps it open first
Windows that the add-in docks in the host (the review window) stay open until they are closed."

        ''' <summary>
        ''' Windows Forms windows, the dialog timer and the COM add-in all need a single-threaded
        ''' apartment.
        ''' </summary>
        <STAThread>
        Public Function Main(args As String()) As Integer
            Dim words As New List(Of String)
            Dim options As New Dictionary(Of String, String)
            Dim i As Integer = 0
            ' Options that take a value consume the next argument; every other argument is a word.
            ' For example "model list --ok" gives the words model and list, with Confirm set.
            While i < args.Length
                Select Case args(i)
                    Case "--ok"
                        DialogDriver.Confirm = True
                    Case "--set"
                        i += 1
                        ' The split stops at the first "=", so "--set Name=a=b" fills Name with
                        ' "a=b".
                        Dim parts As String() = args(i).Split({"="c}, 2)
                        DialogDriver.Values.Add(New KeyValuePair(Of String, String)(parts(0), parts(1)))
                    Case "--wait"
                        i += 1
                        DialogDriver.Delay = CInt(args(i))
                    Case "--diagram", "--select", "--connector", "--package"
                        ' Repeating one of these options keeps only its last value.
                        options(args(i)) = args(i + 1)
                        i += 1
                    Case Else
                        words.Add(args(i))
                End Select
                i += 1
            End While
            ' At least a model path and one action word are needed.
            If words.Count < 2 Then
                Console.WriteLine(Usage)
                Return 2
            End If

            ' Creating the host starts the dialog driver and the add-in before any file is open.
            Dim host As New Host
            host.Open(words(0))
            Dim rep As EA.Repository = host.Repository
            ' Selections are made before any action, in this order: tree package, current diagram
            ' (which sends the open event), selected objects, then the connector.
            If options.ContainsKey("--package") Then rep.SetTreeSelectedPackage(CInt(options("--package")))
            If options.ContainsKey("--diagram") Then host.OpenDiagram(CInt(options("--diagram")))
            If options.ContainsKey("--select") Then rep.SelectObjects(options("--select").Split(","c).Select(Function(s) CInt(s)).ToArray())
            If options.ContainsKey("--connector") Then rep.SelectConnector(CInt(options("--connector")))
            ' 0 means the model root for add-package; add-diagram replaces it with the first
            ' model's package.
            Dim package As Integer = If(options.ContainsKey("--package"), CInt(options("--package")), 0)
            ' Actions joined by "+" run one after the other in the same session.
            Dim actions As New List(Of List(Of String)) From {New List(Of String)}
            ' "list + menus" gives two actions, [list] and [menus], which run in order against one
            ' open file.
            For Each word As String In words.Skip(1)
                If word = "+" Then actions.Add(New List(Of String)) Else actions.Last().Add(word)
            Next
            For Each action As List(Of String) In actions
                ' The words after the action name are its arguments.
                Dim a As List(Of String) = action.Skip(1).ToList()
                Select Case action(0)
                    Case "list"
                        List(rep)
                    Case "menus"
                        For Each m In host.Menus()
                            Console.WriteLine("{0,-9} {1,-14} {2,-40} {3}", m(0), m(1), m(2), If(m(3) = "True", "enabled", "disabled"))
                        Next
                    Case "menu"
                        If Not host.ClickMenu(a(0)) Then Console.WriteLine("No enabled menu item: " & a(0))
                    Case "add-package"
                        Console.WriteLine("Package " & host.AddPackage(a(0), package).PackageID)
                    Case "add-diagram"
                        ' The resolved root package is kept, so later add-diagram actions in the
                        ' same session reuse it.
                        If package = 0 Then package = CType(rep.Models.GetAt(0), EA.Package).PackageID
                        Console.WriteLine("Diagram " & host.AddDiagram(a(0), a(1), package).DiagramID)
                    Case "add-element"
                        ' Without X and Y, the element is placed at (10, 10).
                        Dim e As EA.Element = host.AddElement(a(0), a(1), a(2), If(a.Count > 3, CInt(a(3)), 10), If(a.Count > 4, CInt(a(4)), 10))
                        Console.WriteLine(If(e Is Nothing, "Refused", "Element " & e.ElementID))
                    Case "add-connector"
                        Dim c As EA.Connector = host.AddConnector(a(0), a(1), CInt(a(2)), CInt(a(3)))
                        Console.WriteLine(If(c Is Nothing, "Refused", "Connector " & c.ConnectorID))
                    Case "drop"
                        host.Drop(CInt(a(0)), CInt(a(1)), CInt(a(2)), If(a.Count > 3, CInt(a(3)), 0))
                    Case "dblclick-element"
                        Console.WriteLine("Handled: " & host.DoubleClickElement(CInt(a(0))))
                    Case "dblclick-connector"
                        Console.WriteLine("Handled: " & host.DoubleClickConnector(CInt(a(0))))
                    Case "open-diagram"
                        host.OpenDiagram(CInt(a(0)))
                    Case "modify-diagram"
                        host.ModifyDiagram(CInt(a(0)))
                    Case "close-diagram"
                        host.CloseDiagram(CInt(a(0)))
                    Case "delete-object"
                        host.DeleteObject(CInt(a(0)))
                    Case "delete-connector"
                        host.DeleteConnector(CInt(a(0)))
                    Case "output-dblclick"
                        ' The index is checked against the current output lines, whose numbering
                        ' is the one printed at the end of the run.
                        If CInt(a(0)) < rep.OutputLines.Count Then host.DoubleClickOutput(CInt(a(0))) Else Console.WriteLine("No output line " & a(0))
                    Case "select"
                        host.SelectElement(CInt(a(0)))
                    Case "wait"
                        Threading.Thread.Sleep(CInt(a(0)))
                    Case Else
                        Console.WriteLine(Usage)
                        Return 2
                End Select
                ' After each action, windows the add-in has newly docked are filled and their
                ' named button clicked, so a later action sees their result.
                DialogDriver.FillDocked()
            Next
            ' The list is copied before the loop, since windows close while it runs.
            For Each window As Form In Application.OpenForms.Cast(Of Form).ToList()
                ' Without --ok, each open window runs its own message loop until the user closes
                ' it.
                If Not DialogDriver.Confirm Then Application.Run(window)
            Next
            For n As Integer = 0 To rep.OutputLines.Count - 1
                ' Each line is printed with its 0-based index, which output-dblclick takes, and
                ' with the ID the add-in gave it.
                Console.WriteLine("[output line {0}, ID {1}] {2}", n, rep.OutputLines(n).Id, rep.OutputLines(n).Text)
            Next
            Dim current As EA.Diagram = rep.GetCurrentDiagram()
            ' The filter and the selection of the diagram that is current at the end are printed
            ' only when set.
            If current IsNot Nothing AndAlso current.FilterElements <> "" Then Console.WriteLine("[filter of diagram {0}] {1}", current.DiagramID, current.FilterElements)
            If current IsNot Nothing AndAlso current.SelectedObjects.Count > 0 Then Console.WriteLine("[selected on diagram {0}] {1}", current.DiagramID, String.Join(",", current.SelectedObjects.Cast(Of EA.DiagramObject).Select(Function(o) o.ElementID)))
            ' Close tells the add-in before the file is closed.
            host.Close()
            Return 0
        End Function

        Private Sub List(rep As EA.Repository)
            ' The IDs printed here are the ones the actions and options take.
            For Each row In Rows(rep, "SELECT Package_ID, Name FROM t_package ORDER BY Package_ID")
                Console.WriteLine("package   {0,-5} {1}", row(0), row(1))
            Next
            For Each row In Rows(rep, "SELECT Diagram_ID, MetaType, Name FROM t_diagram ORDER BY Diagram_ID")
                Console.WriteLine("diagram   {0,-5} {1,-20} {2}", row(0), row(1), row(2))
            Next
            ' The last column is the element's "ID" property value, or empty when it has none.
            For Each row In Rows(rep, "SELECT o.Object_ID, o.Object_Type, COALESCE(o.Stereotype, '') AS Stereotype, o.Name, COALESCE((SELECT Value FROM t_objectproperties p WHERE p.Object_ID = o.Object_ID AND p.Property = 'ID'), '') AS ID FROM t_object o ORDER BY o.Object_ID")
                Console.WriteLine("element   {0,-5} {1,-12} {2,-16} {3,-24} {4}", row(0), row(1), row(2), row(3), row(4))
            Next
            For Each row In Rows(rep, "SELECT Connector_ID, Connector_Type, COALESCE(Stereotype, '') AS Stereotype, Start_Object_ID, End_Object_ID FROM t_connector ORDER BY Connector_ID")
                Console.WriteLine("connector {0,-5} {1,-12} {2,-16} {3} -> {4}", row(0), row(1), row(2), row(3), row(4))
            Next
        End Sub

        Private Function Rows(rep As EA.Repository, sql As String) As IEnumerable(Of String())
            ' SQLQuery returns the rows as XML text.
            Dim xml As String = rep.SQLQuery(sql)
            ' A result without any Row element is returned as an empty list without being parsed.
            If Not xml.Contains("<Row>") Then Return New List(Of String())
            ' Each row's child values keep the order of the selected columns, so row(0) is the
            ' first column; the sequence is built lazily as the caller iterates.
            Return XDocument.Parse(xml).Descendants("Row").Select(Function(r) r.Elements().Select(Function(c) c.Value).ToArray())
        End Function
    End Module
End Namespace
