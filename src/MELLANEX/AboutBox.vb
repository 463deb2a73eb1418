' An about dialog that fills its labels from resources and application info when it loads, and
' shows an unsupported-type warning only when the constructor received true.
Namespace MELLANEX

Partial Friend NotInheritable Class AboutBox

    Public Sub New(ByVal disabled As Boolean)

        ' Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

        _disabled = disabled
    End Sub

    Private Sub AboutBox_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        LabelProductName.Text = My.Resources.LABEL_SCDLADDIN
        LabelVersion.Text = String.Format(My.Resources.LABEL_VERSION, My.Application.Info.Version.ToString)
        LabelCopyright.Text = My.Application.Info.Copyright
        ' When the flag is false, the warning label keeps its designer text.
        If _disabled Then LabelWarning.Text = My.Resources.LABEL_UNSUPPORTEDTYPE
    End Sub


    Private ReadOnly _disabled As Boolean
End Class
End Namespace
