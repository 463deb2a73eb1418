Public Class MenuTests
    <Fact>
    Public Sub MenusShowTheirCaptionsAndSubmenus()
        OnUi(Sub()
                 Dim host = OpenNewModel()
                 Dim menus = host.Menus()
                 host.Close()
                 Dim captions = menus.Select(Function(m) m(2)).ToList()
                 Assert.Contains("-MELLANEX", captions)
                 Assert.Equal(captions.Count, captions.Distinct().Count() + 1) ' "-MELLANEX" heads both menus
                 Assert.Contains(menus, Function(m) m(1).StartsWith("-") AndAlso m(1) <> "-MELLANEX")
                 Assert.All(menus, Sub(m) Assert.False(String.IsNullOrWhiteSpace(m(2))))
             End Sub)
    End Sub
End Class
