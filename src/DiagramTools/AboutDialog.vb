Imports System.Windows.Forms

Namespace DiagramTools
Partial Friend NotInheritable Class AboutDialog

    Private ReadOnly warn As Boolean

    Public Sub New(ByVal showWarning As Boolean)

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        warn = showWarning
    End Sub

    Private Sub AboutDialog_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Alle Informationen zur Baugruppe über die Anwendung in Kopfzeile einrichten.
        LabelProductName.Text = My.Resources.LabelMellanexAddin
        ' LabelVersion is used as a format string; its placeholder gets the assembly version, e.g.
        ' 1.2.0.0.
        LabelVersion.Text = String.Format(My.Resources.LabelVersion, My.Application.Info.Version.ToString)
        LabelCopyright.Text = My.Application.Info.Copyright
        ' Without the flag the warning label keeps its resource text.
        If warn Then LabelWarning.Text = My.Resources.LabelUnsupportedType
    End Sub

End Class
End Namespace
