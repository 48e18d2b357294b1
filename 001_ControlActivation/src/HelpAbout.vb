''' <summary>
''' The About box opened from the dialog's left menu: the application's name, the program's
''' version and the licensing engine's version.
''' </summary>
Public Class HelpAbout
    Inherits System.Windows.Forms.Form

    Friend WithEvents lblAbout As New Label()
    Friend WithEvents btnOK As New Button()

    Public Sub New()
        Dim engine As New License.ProductLicense()
        Dim engineVersion As String = ""
        Try
            engine.nReturnVersion()
            engineVersion = engine.Version
        Catch ex As Exception
            engineVersion = My.Settings.CA_FILECHCK_MISSING
        End Try

        Text = My.Settings.Text_PanelMain_About & " " & My.Settings.Application_Name
        FormBorderStyle = FormBorderStyle.FixedDialog
        MinimizeBox = False
        MaximizeBox = False
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(360, 150)

        lblAbout.Location = New Point(12, 12)
        lblAbout.Size = New Size(336, 90)
        lblAbout.Text = My.Settings.Application_Name & vbCrLf & vbCrLf &
           "Version " & My.Application.Info.Version.ToString() & vbCrLf &
           My.Settings.Text_Status_FilechckVersion & " " & engineVersion

        btnOK.Text = "OK"
        btnOK.DialogResult = DialogResult.OK
        btnOK.Location = New Point(273, 115)
        AcceptButton = btnOK
        CancelButton = btnOK

        Controls.Add(lblAbout)
        Controls.Add(btnOK)
    End Sub

End Class
