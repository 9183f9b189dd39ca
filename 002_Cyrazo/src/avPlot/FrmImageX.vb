Namespace avPlot
    Partial Friend Class FrmImageX
        Inherits System.Windows.Forms.Form

        ''' <summary>
        ''' Picture1 and Picture2 stay Nothing until InitializeComponent runs below.
        ''' </summary>
        <System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
            MyBase.New()
            'This call is required by the Windows Form Designer.
            InitializeComponent()
        End Sub

    End Class
End Namespace
