Imports Example

Public Class MenuTests
    <Fact>
    Public Sub MenusShowTheirCaptionsAndSubmenus()
        OnUi(Sub()
                 Dim host = OpenNewModel()
                 Dim menus = host.Menus()
                 host.Close()
                 ' Index 2 of each menu row holds the caption.
                 Dim captions = menus.Select(Function(m) m(2)).ToList()
                 Assert.Contains("-MELLANEX", captions)
                 ' Captions must all be distinct, with exactly one repeat allowed.
                 Assert.Equal(captions.Count, captions.Distinct().Count() + 1) ' "-MELLANEX" heads both menus
                 ' At least one submenu header other than the top one must exist.
                 Assert.Contains(menus, Function(m) m(1).StartsWith("-") AndAlso m(1) <> "-MELLANEX")
                 Assert.All(menus, Sub(m) Assert.False(String.IsNullOrWhiteSpace(m(2))))
             End Sub)
    End Sub
    <Fact>
    Public Sub CancelledProjectModeLeavesOnlyAbout()
        OnUi(Sub()
                 DialogDriver.Hook = Nothing
                 ' Confirm is on and Cancel is answered, so the prompt met while opening the new
                 ' model is cancelled.
                 DialogDriver.Confirm = True
                 Answer("ButtonCancel", "")
                 Dim host As New Host
                 host.Open(IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".eadb"))
                 ' Index 3 holds the enabled flag as text; after the cancel, the only enabled
                 ' entry left is About.
                 Dim enabled = host.Menus().Where(Function(m) m(3) = "True").Select(Function(m) m(2)).ToList()
                 host.Close()
                 Assert.Equal({"About..."}, enabled)
             End Sub)
    End Sub
End Class
