' Builds the licensing form's startup state from the license audit, then opens it in one of three
' screen modes. Load first checks the licensing library and asks for a license audit. It then
' reads the license status string to set ScreenMode, ScreenPurpose and the option captions; trial
' and lease states also get a progress bar and countdown text. Stored proxy settings are pushed
' into oProductActivation before ScreenSetup draws the chosen mode. Each failure shows a message,
' calls CloseDown and leaves before the form is activated.
Imports Microsoft.Win32
Imports System.Security.Permissions
Imports System.Runtime.InteropServices

Partial Public Class ProductActivation
  Inherits Form

  ''' <summary>
  ''' The WithEvents control fields let any method of the class attach to their events through a
  ''' Handles clause.
  ''' </summary>
  Friend WithEvents btnPaste2 As System.Windows.Forms.Button
  Friend WithEvents optTrialDeactivate As System.Windows.Forms.RadioButton
  Friend WithEvents grpNotRegistered As System.Windows.Forms.GroupBox
  Friend WithEvents lblNotRegistered As System.Windows.Forms.Label
  Friend WithEvents btnRegisterNow As System.Windows.Forms.Button
  Friend WithEvents lblEnterRegistration As System.Windows.Forms.Label
  Friend WithEvents grpAlreadyRegistered As System.Windows.Forms.GroupBox
  Friend WithEvents txtRegisteredPassword As System.Windows.Forms.TextBox
  Friend WithEvents lblRegisteredPassword As System.Windows.Forms.Label
  Friend WithEvents lblRegisteredUsername As System.Windows.Forms.Label
  Friend WithEvents lblAlreadyRegistered As System.Windows.Forms.Label
  Friend WithEvents btnAlreadyRegistered As System.Windows.Forms.Button
  Friend WithEvents txtRegisteredUsername As System.Windows.Forms.TextBox
  Friend WithEvents lblEnterUsername As System.Windows.Forms.Label
  Friend WithEvents lblEnterProofOfRemovalCode As System.Windows.Forms.Label
  Friend WithEvents pnlImportCertificate As System.Windows.Forms.Panel
  Friend WithEvents rtbImportNotes As System.Windows.Forms.RichTextBox
  Friend WithEvents lnklblWebActivate2 As System.Windows.Forms.LinkLabel
  Friend WithEvents grpImportCertificate As System.Windows.Forms.GroupBox
  Friend WithEvents pnlInstallationID3 As System.Windows.Forms.Panel
  Friend WithEvents btnCopy_InstallationID3 As System.Windows.Forms.Button
  Friend WithEvents txtInstallationID3 As System.Windows.Forms.TextBox
  Friend WithEvents lblInstallationID3 As System.Windows.Forms.Label
  Friend WithEvents btnImportCertificate As System.Windows.Forms.Button
  Friend WithEvents btnPaste_LicenseCertificate As System.Windows.Forms.Button
  Friend WithEvents txtLicenseCertificate As System.Windows.Forms.TextBox
  Friend WithEvents lblEnterLicenseCertificate As System.Windows.Forms.Label
  Friend WithEvents pnlExportCertificate As System.Windows.Forms.Panel
  Friend WithEvents lnklblWebDeactivate As System.Windows.Forms.LinkLabel
  Friend WithEvents rtbExportNotes As System.Windows.Forms.RichTextBox
  Friend WithEvents grpExportCertificate As System.Windows.Forms.GroupBox
  Friend WithEvents lblEnterRemovalCertificate As System.Windows.Forms.Label
  Friend WithEvents btnCopy_ExportCertificate As System.Windows.Forms.Button
  Friend WithEvents txtExportCertificate As System.Windows.Forms.TextBox
  Friend WithEvents btnExportCertificate As System.Windows.Forms.Button
  Friend WithEvents lnklblImportCertificate As System.Windows.Forms.LinkLabel
  Friend WithEvents lnklblExportCertificate As System.Windows.Forms.LinkLabel
  Friend WithEvents txtExportLN As System.Windows.Forms.TextBox
  Friend WithEvents lblExportLN As System.Windows.Forms.Label
  Friend WithEvents btnPaste_EC_LicenseCode As System.Windows.Forms.Button
  Friend WithEvents btnPaste_DeactivateLN As System.Windows.Forms.Button
  Friend WithEvents txtImportLN As System.Windows.Forms.TextBox
  Friend WithEvents lblImportLN As System.Windows.Forms.Label
  Friend WithEvents btnCopy_IC_LicenseCode As System.Windows.Forms.Button
  Friend WithEvents lnklblImportCertificate2 As System.Windows.Forms.LinkLabel
  Friend WithEvents SpinningLoader As System.Windows.Forms.PictureBox

  ''' <summary>
  ''' The order matters: the library check comes first, then the audit, then the status branches.
  ''' ScreenSetup must run last, because it reads the ScreenMode and ScreenPurpose those branches
  ''' choose.
  ''' </summary>
  Private Sub ProductActivation_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
    Try
      Dim Result As Integer
      Dim LicensePeriod As Integer
      Dim LicenseError As String
      Dim LicensePeriodLeft As Integer

      Text = My.Settings.Application_Name
      blnCreateForm = True
      PanelProgress.Visible = False

      ' If the licensing library does not validate, nothing else runs: the form closes before any
      ' audit or screen configuration.
      If oProductActivation.ValidateNalperionLibrary() = False Then
        CloseDown()
        Exit Sub
      End If

      VersionConfigure()
      ScreenConfigure()

      ' These defaults make an empty LicenseError mean the audit finished without throwing.
      LicensePeriod = 0
      LicensePeriodLeft = 0
      LicenseError = ""
      ' A failed audit is caught here rather than by the outer handler. Its message goes to the
      ' user with the CA_Information caption, and then the form closes.
      Try
        Result = oProductActivation.nAuditLicense(LicensePeriod)
      Catch ex As Exception
        LicenseError = ex.Message
      End Try
      If LicenseError <> "" Then
        MessageBox.Show(My.Application.SplashScreen, LicenseError, My.Settings.CA_Information)
        CloseDown()
        Exit Sub
      End If

      ' Only the three groups of status strings below set a mode; any other status leaves
      ' ScreenMode and ScreenPurpose as they were when ScreenSetup runs.
      If oProductActivation.LicenseStatus = "Activated" OrElse oProductActivation.LicenseStatus = "Lease-Activated" Then
        optTrialDeactivate.Visible = True
        If My.Settings.Deactivate_Ask = True Then
        End If
        ScreenMode = Mode.DeactivateApplication
        blnLicenseDeactivate = True
        ScreenPurpose = "Activated"
      Else
        ' A missing, deactivated or undetermined license is sent to the activation-required
        ' screen.
        If oProductActivation.LicenseStatus = "None" OrElse _
           oProductActivation.LicenseStatus = "Deactivated" OrElse _
           oProductActivation.LicenseStatus = "Indeterminate" Then
          ScreenMode = Mode.ActivationRequired
          ScreenPurpose = "Install"
          optActivate.Text = My.Settings.Text_PanelMain_ActivationRequired_Activate
          optTry.Text = "Request a free license" & vbCrLf & "(Zalravel Premium && Subscription clients only)"
          optBuy.Text = My.Settings.Text_PanelMain_ActivationRequired_Buy
        Else
          ' Evaluations, whether running or expired, and expired leases share the trial screen.
          ' The period type then decides whether the counts are days or uses.
          If oProductActivation.LicenseStatus = "Evaluation-Ok" OrElse _
            oProductActivation.LicenseStatus = "Evaluation-Expired" OrElse _
            oProductActivation.LicenseStatus = "Lease-Expired" Then
            ScreenMode = Mode.TrialApplication
            ScreenPurpose = "Trial"
            optTrialDeactivate.Enabled = False
            optTrialDeactivate.Visible = False
            Dim PeriodNamePeriodLeft As String = ""
            Dim PeriodType As String = ""
            ' The "Uses" label depends on the status: a lease that has expired gets the lease
            ' wording, and anything else gets the trial wording. An unlisted PeriodType leaves
            ' both strings empty, so PeriodNameMax stays 0.
            Select Case oProductActivation.PeriodType
              Case "Lease" : PeriodNamePeriodLeft = My.Settings.Text_LeaseLeft : PeriodType = "Day"
              Case "Trial" : PeriodNamePeriodLeft = My.Settings.Text_TrialLeft : PeriodType = "Day"
              Case "Demo" : PeriodNamePeriodLeft = My.Settings.Text_TrialLeft : PeriodType = "Day"
              Case "Uses" : PeriodNamePeriodLeft = CStr(IIf(oProductActivation.LicenseStatus = "Lease-Expired", My.Settings.Text_LeaseLeft, My.Settings.Text_TrialLeft)) : PeriodType = "Use"
            End Select

            Dim PeriodNameMax As Integer = 0
            If PeriodType = "Use" Then
              PeriodNameMax = My.Settings.Trial_Uses
            ElseIf PeriodType = "Day" Then
              PeriodNameMax = My.Settings.Trial_Period_Days
            End If
            ' For an expired evaluation or lease the bar is forced to 0. Otherwise the remaining
            ' period is clamped into the range 0 to PeriodNameMax; with a maximum of 30, a value
            ' of 45 shows as 30 and -3 as 0.
            With uprgbar
              .Maximum = PeriodNameMax
              .Minimum = 0
              .Step = 1
              If oProductActivation.LicenseStatus = "Evaluation-Expired" OrElse oProductActivation.LicenseStatus = "Lease-Expired" Then
                .Value = 0
              Else
                .Value = CInt(IIf(oProductActivation.LicensePeriod < 0, 0, IIf(oProductActivation.LicensePeriod > PeriodNameMax, PeriodNameMax, oProductActivation.LicensePeriod)))
              End If
            End With

            ' Negative remaining periods count as 0 so the text never shows a negative number.
            LicensePeriodLeft = CInt(IIf(oProductActivation.LicensePeriod < 0, 0, oProductActivation.LicensePeriod))
            Dim LicensePeriodLeft2 As String
            Dim LicensePeriodLeft3 As String
            ' Exactly 1 picks the singular texts: TrialLeft1 and Try1 for days, TrialLeft3 and
            ' Try3 for uses. Every other value, 0 included, picks the plural texts: 2 for days, 4
            ' for uses.
            If LicensePeriodLeft = 1 Then
              If PeriodType = "Day" Then
                LicensePeriodLeft2 = My.Settings.Text_TrialLeft1
                LicensePeriodLeft3 = My.Settings.Text_PanelMain_TrialActivate_Try1
              Else
                LicensePeriodLeft2 = My.Settings.Text_TrialLeft3
                LicensePeriodLeft3 = My.Settings.Text_PanelMain_TrialActivate_Try3
              End If
            Else
              If PeriodType = "Day" Then
                LicensePeriodLeft2 = My.Settings.Text_TrialLeft2
                LicensePeriodLeft3 = My.Settings.Text_PanelMain_TrialActivate_Try2
              Else
                LicensePeriodLeft2 = My.Settings.Text_TrialLeft4
                LicensePeriodLeft3 = My.Settings.Text_PanelMain_TrialActivate_Try4
              End If
            End If
            ' The placeholders are filled in by plain text replacement; with 7 days left,
            ' "[PeriodLength]" becomes "7". A template without a placeholder passes through
            ' unchanged.
            LicensePeriodLeft2 = Replace(LicensePeriodLeft2, "[PeriodType]", PeriodNamePeriodLeft)
            LicensePeriodLeft2 = Replace(LicensePeriodLeft2, "[PeriodLength]", LicensePeriodLeft.ToString())
            ' Expired states replace the countdown caption with a fixed notice. For an expired
            ' evaluation, EvaluationExpiredType chooses between the uses-exhausted and
            ' period-expired wording.
            Select Case oProductActivation.LicenseStatus
              Case "Evaluation-Expired" : grpTrailPeriod.Text = CStr(IIf(oProductActivation.EvaluationExpiredType = "Use", My.Settings.CA_Trial_Uses_Exhausted, My.Settings.CA_Trial_Period_Expired))
              Case "Lease-Expired" : grpTrailPeriod.Text = My.Settings.CA_Lease_Expired
              Case Else : grpTrailPeriod.Text = LicensePeriodLeft2
            End Select
            LicensePeriodLeft3 = Replace(LicensePeriodLeft3, "[PeriodType]", PeriodNamePeriodLeft)
            LicensePeriodLeft3 = Replace(LicensePeriodLeft3, "[Application]", My.Settings.Application_Name)
            LicensePeriodLeft3 = Replace(LicensePeriodLeft3, "[PeriodLength]", LicensePeriodLeft.ToString())
            ' With no period left, the request option is both disabled and hidden, so only
            ' activate, buy and deactivate remain.
            If oProductActivation.LicensePeriod <= 0 Then
              optTrialTry.Enabled = False
              optTrialTry.Visible = False
            End If
            optTrialActivate.Text = My.Settings.Text_PanelMain_TrialActivate_Activate
            optTrialTry.Text = "Request a free license" & vbCrLf & "(Zalravel Premium && Subscription clients only)"
            optTrialBuy.Text = My.Settings.Text_PanelMain_TrialActivate_Buy
            optTrialDeactivate.Text = My.Settings.Text_PanelMain_TrialActivate_Deactivate & " " & My.Settings.Application_Name
            ' TrialType takes the title template with "[TrialType]" swapped for the same period
            ' label used in the captions.
            TrialType = My.Settings.Text_Title_TrialApplication
            TrialType = Replace(TrialType, "[TrialType]", PeriodNamePeriodLeft)
          End If
        End If
      End If

      ' Proxy values start empty. A server is applied only when ReadProxyFile leaves a non-empty
      ' name, and credentials only when a username is present as well.
      Dim sServer As String = ""
      Dim iPort As Integer = 0
      Dim sUsername As String = ""
      Dim sPassword As String = ""

      oProductActivation.ReadProxyFile(sServer, iPort, sUsername, sPassword)
      If sServer <> "" Then
        oProductActivation.ProxyPort = sServer
        oProductActivation.PortNumber = iPort
        If sUsername <> "" Then
          oProductActivation.ProxyUsername = sUsername
          oProductActivation.ProxyPassword = sPassword
        End If
      End If

      ' The proxy is configured after the proxy values are copied, so the oCA passed here is set
      ' up once those values are in place.
      SetupWebProxy(oCA)

      ScreenSetup()

    Catch ex As Exception
      MessageBox.Show(My.Application.SplashScreen, ex.Message, My.Settings.Application_Name, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
      CloseDown()
      Exit Sub
    End Try

    ' This is reached only when no early exit happened, which brings the configured form to the
    ' foreground.
    Me.Activate()

  End Sub

End Class
