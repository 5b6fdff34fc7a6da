' Edits the connection settings kept in two XML configuration files and shows them in a settings
' window. Load resolves both file paths from the first command-line argument or from registry
' values, then copies the startup key/value entries and the provider logging flags into text boxes
' and check boxes. Any edit turns on a verify button and turns off Apply and OK. Verifying the eB
' connection through a system adapter fills the MDF fields, writes per-market ticker CSV files and
' lets the user save again. ApplySettings writes the fields back into both files, so Load must
' have set installConfigFile and traderConfigFile before any save.
Imports System.Xml
Imports TaltaLor.SharedServices.Integration
Imports System.IO
Public Class Form1

    ''' <summary>
    ''' False while Form1_Load fills the fields and set True in Form1_Shown; the TextChanged
    ''' handlers write "Click button" only once it is True, so values filled during loading leave
    ''' the notification labels unchanged.
    ''' </summary>
    Dim firstload As Boolean
    ''' <summary>
    ''' Font currently assigned to lblViewWebsite by cmboSelecteBServer_SelectedIndexChanged; each
    ''' new selection disposes the previous one after replacing it.
    ''' </summary>
    Dim myFont As Font
    Dim arrSS() As String = {"Verisign", "Thawte"}
    Dim storeP As String
    ''' <summary>
    ''' Set by a combo selection when the fourth field of the chosen market row is longer than three
    ''' characters; it gates the hand cursor, the URL tooltip and opening websiteURL.
    ''' </summary>
    Dim hasWebsite As Boolean = False
    ''' <summary>
    ''' True only when neither configuration path is set; Form1_Shown then exits the application.
    ''' </summary>
    Dim noConfigLoaded As Boolean
    ''' <summary>
    ''' Built in Form1_Load as GetTraderConfigFolder &amp; "\" &amp; GetConfigFolder. This file
    ''' takes precedence when loading and receives all eight startup keys plus the two logging flags
    ''' on save.
    ''' </summary>
    Dim installConfigFile As String = ""
    ''' <summary>
    ''' Built in Form1_Load as GeteBRconfigXML &amp; "\" &amp; GetMDFconfigXML. It supplies the
    ''' orders log file label and receives only the four eB keys on save.
    ''' </summary>
    Dim traderConfigFile As String = ""
    ''' <summary>
    ''' Replaced by the fourth field of the selected mkts row; lblViewWebsite_Click opens it only
    ''' while hasWebsite is True, which only a selection sets, so it is always the selected row's
    ''' value when it is opened.
    ''' </summary>
    Dim websiteURL As String = "http://taltalor.com/Getobexcerttropo.html"
    ''' <summary>
    ''' While this is True, choosing automatic settings is undone and the user is sent back to
    ''' manual entry.
    ''' </summary>
    Dim loadCert As Boolean = True
    ''' <summary>
    ''' One row per line of MKT.dat split on commas: index 0 is the name shown in the combo, 1 the
    ''' server IP, 2 the port, 3 the website. It is loaded once, the first time automatic mode is
    ''' chosen while it is Nothing.
    ''' </summary>
    Dim mkts()() As String
    Private ToolTip1 As New ToolTip()
    Public MyVersion As String = "1.0.0.39"
    ''' <summary>
    ''' Nothing until btnVerifyeBSettings_Click succeeds and stores the adapter's MDF settings;
    ''' btnVerifyMDFSettings_Click passes it to the MDF adapter.
    ''' </summary>
    Private mdfConfig As MDFAdapterSettings
    ''' <summary>
    ''' Declared WithEvents so that assigning a new adapter attaches
    ''' MDFServer_MDFAuthenticationSucceed to its authentication event.
    ''' </summary>
    Private WithEvents MDFServer As IMDFAdapter

    ''' <summary>
    ''' The first command-line argument. When present, the path getters build paths from it instead
    ''' of reading the registry.
    ''' </summary>
    Dim existsettingpath As String
    ''' <summary>
    ''' Set True before eB verification writes the MDF fields, so the TextChanged handlers of
    ''' txtMDFServerIP and txtMDFServerPort do not treat those writes as user edits; only key events
    ''' in txtMDFServerIP clear it.
    ''' </summary>
    Public filledByVerification As Boolean
    ''' <summary>
    ''' Maps an Integer market id to a market title; FillMKTs(String) fills it, and the ticker
    ''' writer uses it to choose each CSV file name. Nothing here clears it, so entries from earlier
    ''' verifications stay.
    ''' </summary>
    Private marketTitles As New Collections.Hashtable


#Region "Controls events"
    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The inner Try reports load errors with the exception text; the outer one swallows
        ' anything that escapes that handler.
        Try
            Try
                Try
                    Me.Text = Me.Text + "                                                                                                                               ver: " & MyVersion

                Catch ex As Exception
                End Try

                Try

                    ' Without an argument, CommandLineArgs(0) throws, the registry writes below
                    ' are skipped and existsettingpath stays Nothing, which VB string comparison
                    ' treats as "", so the getters fall back to the registry.
                    existsettingpath = My.Application.CommandLineArgs(0)

                    ' Stores the argument as a folder in the first key and as folder plus XML file
                    ' name in the WOW6432Node key, matching what GetTraderConfigFolder and
                    ' GeteBRconfigXML read on a later run without an argument. A missing key or
                    ' lack of write access throws and is ignored by the empty Catch.
                    Dim eBr As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\\Zag\Tech\TaltaLor\BridgeServer", True)
                    eBr.SetValue("TraderConfigFolder", existsettingpath)
                    eBr.Close()

                    Dim eBr2 As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\\WOW6432Node\\Zag\Tech\TaltaLor\BridgeServer", True)
                    eBr2.SetValue("TraderConfigFolder", existsettingpath & "\TaltaLorBridgeServer.xml")
                    eBr2.Close()
                Catch ex As Exception
                End Try


                firstload = False
                noConfigLoaded = False
                Dim xmlproviders As New XmlDocument
                Try
                    ' The per-user config file is only scanned as text. For example,
                    ' "<x>BridgeServer=host</x>" splits on "BridgeServer" into a second piece
                    ' "=host</x>", and splitting that on "</" leaves "=host".
                    Dim configurationfile As String = Environment.GetEnvironmentVariable("localappdata") & "\Zag\SolneRa\SolneRa.config"
                    Dim strconfig As String = ""
                    Dim bridgeServerEntry As String = ""
                    If File.Exists(configurationfile) Then
                        strconfig = File.ReadAllText(configurationfile)
                    Else
                        MsgBox("Missing Zago.exe.config file in application directory! ", MsgBoxStyle.Exclamation)
                    End If
                    bridgeServerEntry = ""
                    If strconfig.Contains("BridgeServer") Then
                        bridgeServerEntry = Split(Split(strconfig, "BridgeServer")(1), "</")(0)
                    Else
                        MsgBox("Missing entry in traderconfiguration file", MsgBoxStyle.OkOnly)
                    End If

                    ' GetDirectoryName applied to the code-base URI leaves a "file:\" prefix, and
                    ' the split keeps only the local folder after it.
                    Dim programFolder As String = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().GetName().CodeBase)
                    programFolder = Split(programFolder, "file:\")(1)
                Catch ex As Exception
                    MsgBox("error loading default providers list " & ex.ToString)
                End Try

                ' An empty context menu replaces the default edit menu on both port boxes, so
                ' nothing can be pasted from the right-click menu; the KeyPress handlers filter
                ' typed characters.
                Dim contextM As New ContextMenuStrip()
                Me.txtMDFServerPort.ContextMenuStrip = contextM
                Me.txteBPortNumber.ContextMenuStrip = contextM

                Dim folderPart As String = GetTraderConfigFolder()
                Dim filePart As String = GetConfigFolder()
                ' Both parts must be present. If not, loading stops with the fields empty, and the
                ' window stays open because noConfigLoaded is still False.
                If folderPart <> "" And filePart <> "" And folderPart <> Nothing And filePart <> Nothing Then
                    ' For example, folder "C:\App" and value "Main.xml" give "C:\App\Main.xml". A
                    ' missing ConfigFolder value makes GetConfigFolder return "None", which passes
                    ' this check.
                    installConfigFile = folderPart & "\" & filePart
                Else
                    MsgBox("Problems with TaltaLor installation directory on registry entry !! Please contact administrator!!!", MsgBoxStyle.Exclamation)
                    Exit Sub
                End If

                ' GeteBRconfigXML yields a value that already includes the XML file name, and
                ' GetMDFconfigXML a value read from the same WOW6432Node key; they are joined with
                ' "\" just as above.
                folderPart = GeteBRconfigXML()
                filePart = GetMDFconfigXML()
                If folderPart <> "" And filePart <> "" Then
                    traderConfigFile = folderPart & "\" & filePart
                Else
                    MsgBox("Problems with TaltaLor configuration directory on registry entry !! Please contact administrator!!!", MsgBoxStyle.Exclamation)
                    Exit Sub
                End If
                ' The install file takes precedence here; the trader file is loaded in this spot
                ' only when the install path is empty.
                If installConfigFile <> "" And installConfigFile <> Nothing Then
                    xmlproviders.Load(installConfigFile)
                Else
                    If traderConfigFile <> "" And traderConfigFile <> Nothing Then
                        xmlproviders.Load(traderConfigFile)
                    Else
                        MsgBox("Problems with TaltaLor installation directory on eBrExch registry entry !! Please contact administrator!!!")
                        noConfigLoaded = True
                    End If
                End If

                Dim listNode As XmlElement
                If Not noConfigLoaded Then
                    ' Each non-administrator child of startup must carry a "key" attribute, and
                    ' its value is taken from the second attribute by position, so attribute order
                    ' matters: key="eBServerPort" followed by value="9000" puts "9000" in
                    ' txteBPortNumber. A child without attributes throws, the outer Catch shows
                    ' the error, and later fields stay unfilled.
                    listNode = xmlproviders.DocumentElement.Item("startup")
                    For i = 0 To listNode.ChildNodes.Count - 1
                        If listNode.ChildNodes(i).Name <> "administrator" Then
                            Dim settingKey As String = listNode.ChildNodes(i).Attributes("key").Value
                            If settingKey = "eBServerURL" Then
                                txteBServerIP.Text = listNode.ChildNodes(i).Attributes(1).Value
                            ElseIf settingKey = "eBServerUser" Then
                                txteBUserName.Text = listNode.ChildNodes(i).Attributes(1).Value
                            ElseIf settingKey = "eBServerPassword" Then
                                txteBPassword.Text = listNode.ChildNodes(i).Attributes(1).Value
                            ElseIf settingKey = "eBServerPort" Then
                                txteBPortNumber.Text = listNode.ChildNodes(i).Attributes(1).Value
                            End If
                        End If
                    Next

                    If installConfigFile <> "" Then
                        ' The outer loop only finds whether a child named providers exists
                        ' (case-insensitively), but the inner loop walks listNode.FirstChild, so
                        ' providers is expected to be the first child of replaytestsheets. Each of
                        ' its children needs a name attribute. The two logging entries also need a
                        ' value attribute and a providerlogging/logfile element with a filename
                        ' attribute. A value other than True or False leaves the check box as it
                        ' was.
                        listNode = xmlproviders.DocumentElement.Item("replaytestsheets")

                        For i = 0 To listNode.ChildNodes.Count - 1
                            If listNode.ChildNodes(i).Name.ToUpper = "providers".ToUpper Then
                                For j = 0 To listNode.FirstChild.ChildNodes.Count - 1
                                    Select Case listNode.FirstChild.ChildNodes(j).Attributes("name").Value.ToUpper
                                        Case "OrdersLogging".ToUpper
                                            If listNode.FirstChild.ChildNodes(j).Attributes("value").Value.ToUpper = "True".ToUpper Then
                                                chcMDFMsgLogging.Checked = True
                                            ElseIf listNode.FirstChild.ChildNodes(j).Attributes("value").Value.ToUpper = "False".ToUpper Then
                                                chcMDFMsgLogging.Checked = False
                                            End If
                                            lblMDFMsgLogFile.Text = listNode.FirstChild.ChildNodes(j).Item("providerlogging").Item("logfile").Attributes("filename").Value
                                        Case "MarketDataLogging".ToUpper
                                            If listNode.FirstChild.ChildNodes(j).Attributes("value").Value.ToUpper = "True".ToUpper Then
                                                chcMDFDataLogging.Checked = True
                                            ElseIf listNode.FirstChild.ChildNodes(j).Attributes("value").Value.ToUpper = "False".ToUpper Then
                                                chcMDFDataLogging.Checked = False
                                            End If
                                            lblMDFDataLogFile.Text = listNode.FirstChild.ChildNodes(j).Item("providerlogging").Item("logfile").Attributes("filename").Value
                                    End Select

                                Next
                                Exit For
                            End If

                        Next


                        ' The bridge server keys are read only from the install file, which is
                        ' also the only file ApplySettings writes them to.
                        listNode = xmlproviders.DocumentElement.Item("startup")
                        For i = 0 To listNode.ChildNodes.Count - 1
                            If listNode.ChildNodes(i).Name <> "administrator" Then
                                Select Case listNode.ChildNodes(i).Attributes("key").Value
                                    Case "BridgeServerIP"
                                        txtMDFServerIP.Text = listNode.ChildNodes(i).Attributes(1).Value
                                    Case "BridgeServerPort"
                                        txtMDFServerPort.Text = listNode.ChildNodes(i).Attributes(1).Value
                                    Case "BridgeServerUser"
                                        txtMDFUserName.Text = listNode.ChildNodes(i).Attributes(1).Value
                                    Case "BridgeServerPassword"
                                        txtMDFPassword.Text = listNode.ChildNodes(i).Attributes(1).Value
                                End Select
                            End If
                        Next
                    End If

                    If traderConfigFile <> "" Then
                        ' xmlproviders is reused, so loading the trader file replaces the install
                        ' document; this block has to come after all reads from the install file.
                        xmlproviders.Load(traderConfigFile)
                        listNode = xmlproviders.DocumentElement.Item("startup")
                        For i = 0 To listNode.ChildNodes.Count - 1
                            If listNode.ChildNodes(i).Name <> "administrator" Then
                                If listNode.ChildNodes(i).Attributes("key").Value.ToUpper = "OrdersLogFile".ToUpper Then
                                    lblOrdersLogFile.Text = listNode.ChildNodes(i).Attributes(1).Value
                                End If
                            End If
                        Next
                    End If
                End If


                ' Setting the check boxes and text boxes above fired their change handlers, which
                ' may have left Apply on; this forces both save buttons off after loading.
                Me.btnApply.Enabled = False
                Me.btnOK.Enabled = Me.btnApply.Enabled
                Me.rdoCustomizeeBSettings.Select()

            Catch ex As Exception
                Dim msg As String = String.Format("error loading provider default values!{0}", ex.ToString)
                MsgBox(msg, MsgBoxStyle.Exclamation)
            End Try
        Catch ex As Exception
        End Try
    End Sub

    Private Sub Form1_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Shown
        Try
            ' noConfigLoaded is set when no configuration file could be loaded. In that case the
            ' application closes as soon as the window appears.
            If noConfigLoaded Then
                System.Windows.Forms.Application.Exit()
            End If
            ' From here on, edits mark the verification labels with "Click button". When
            ' noConfigLoaded is True, Exit above has already begun closing the application.
            firstload = True
        Catch ex As Exception
            Dim msg As String = String.Format("error in showing the configuration window {0}", ex.ToString)
            MsgBox(msg, MsgBoxStyle.Exclamation)
        End Try
    End Sub

    ''' <summary>
    ''' Has no As clause, so it returns Object, which callers store as String. The result is the
    ''' argument folder with a trailing "\", or the TraderConfigFolder value of the native key, with
    ''' a fixed default folder when the value is absent. A missing key makes OpenSubKey return
    ''' Nothing, and the resulting exception gives the message and "".
    ''' </summary>
    Private Function GetTraderConfigFolder()
        Try
            If existsettingpath = "" Then
                Dim eBr As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\\Zag\Tech\TaltaLor\BridgeServer", False)
                Dim registryValue As String = eBr.GetValue("TraderConfigFolder", "C:\Program Files\Zag\TaltaLor")
                eBr.Close()
                GetTraderConfigFolder = registryValue
            Else
                GetTraderConfigFolder = existsettingpath & "\"
            End If


            ' Only a registry value that exists but is empty reaches this fallback, which uses the
            ' executable's folder.
            If GetTraderConfigFolder = "" Or GetTraderConfigFolder = "" Then
                GetTraderConfigFolder = System.Windows.Forms.Application.StartupPath & "\"
            End If
        Catch ex As Exception
            MsgBox("error reading eBr registry HKEY_LOCAL_MACHINE\SOFTWARE\TelreRex\", MsgBoxStyle.Exclamation)
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Mirrors GetTraderConfigFolder for the WOW6432Node key, but the value it returns is a full
    ''' XML file path, and the argument form appends the fixed XML file name.
    ''' </summary>
    Private Function GeteBRconfigXML() As String
        Try
            If existsettingpath = "" Then
                Dim eBr As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\\WOW6432Node\\Zag\Tech\TaltaLor\BridgeServer", False)
                Dim registryValue As String = eBr.GetValue("TraderConfigFolder", "C:\Program Files\Zag\TaltaLor\TaltaLorBridgeServer.xml")
                eBr.Close()
                GeteBRconfigXML = registryValue
            Else
                GeteBRconfigXML = existsettingpath & "\TaltaLorBridgeServer.xml"
            End If

            ' An empty registry value falls back to the same XML file name in the executable's
            ' folder.
            If GeteBRconfigXML = "" Or GeteBRconfigXML = "" Then
                GeteBRconfigXML = System.Windows.Forms.Application.StartupPath & "\TaltaLorBridgeServer.xml"
            End If
        Catch ex As Exception
            ' As in GetTraderConfigFolder, a missing key returns "", which stops Form1_Load.
            MsgBox("error reading eBr registry HKEY_LOCAL_MACHINE\SOFTWARE\TelreRex\eBrExch", MsgBoxStyle.Exclamation)
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Marks key-downs made with Shift as handled; the KeyPress handler below filters the
    ''' characters themselves.
    ''' </summary>
    Private Sub txteBPortNumber_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txteBPortNumber.KeyDown
        Try
            If e.Shift = True Then
                e.Handled = True
            End If
        Catch ex As Exception
            Dim msg As String = String.Format("error in control input value {0}", ex.ToString)
            MsgBox(msg, MsgBoxStyle.Exclamation)
        End Try
    End Sub

    Private Sub txteBPortNumber_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txteBPortNumber.KeyPress
        Try
            ' Codes 48 to 57 are the digits 0 to 9 and 8 is Backspace; for example, "7" (55) is
            ' kept, while "a" (97) and "-" (45) are dropped, so the box accepts digits only.
            Dim charCode = Asc(e.KeyChar)
            If (charCode < 48 Or charCode > 57) And charCode <> 8 Then
                e.Handled = True
            End If
        Catch ex As Exception
            Dim msg As String = String.Format("error in control input value {0}", ex.ToString)
            MsgBox(msg, MsgBoxStyle.Exclamation)
        End Try
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Try
            ' The window closes only when both files were saved; on failure ApplySettings has
            ' already shown the error and the form stays open.
            If ApplySettings() Then Me.Close()

        Catch ex As Exception
            Dim msg As String = String.Format("error in saving and closing window {0}", ex.ToString)
            MsgBox(msg, MsgBoxStyle.Exclamation)
        End Try
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Try
            Me.Close()

        Catch ex As Exception
            Dim msg As String = String.Format("error closing window {0}", ex.ToString)
            MsgBox(msg, MsgBoxStyle.Exclamation)
        End Try


    End Sub

    Private Sub btnApply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnApply.Click
        Try
            If Not ApplySettings() Then Exit Sub
            ' After a successful save nothing is pending, so Cancel becomes Close and both save
            ' buttons stay off until the next edit.
            Me.btnCancel.Text = "Close"
            Me.btnApply.Enabled = False
            Me.btnOK.Enabled = Me.btnApply.Enabled

        Catch ex As Exception
            Dim msg As String = String.Format("error in saving settings {0}", ex.ToString)
            MsgBox(msg, MsgBoxStyle.Exclamation)
        End Try
    End Sub


    Private Sub chcMDFDataLogging_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chcMDFDataLogging.CheckedChanged
        Try
            ' Saving is allowed only when neither verify button is enabled, that is, when no
            ' unverified edit remains on either the eB or the MDF side.
            Me.btnApply.Enabled = Not Me.btnVerifyMDFSettings.Enabled And Not Me.btnVerifyeBSettings.Enabled

            Me.btnOK.Enabled = Me.btnApply.Enabled
        Catch ex As Exception
            Dim msg As String = String.Format("error in enabling save options {0}", ex.ToString)
            MsgBox(msg, MsgBoxStyle.Exclamation)
        End Try
    End Sub

    Private Sub chcMDFMsgLogging_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chcMDFMsgLogging.CheckedChanged
        Try
            Me.btnApply.Enabled = Not Me.btnVerifyMDFSettings.Enabled And Not Me.btnVerifyeBSettings.Enabled

            Me.btnOK.Enabled = Me.btnApply.Enabled
        Catch ex As Exception
            Dim msg As String = String.Format("error in enabling save options {0}", ex.ToString)
            MsgBox(msg, MsgBoxStyle.Exclamation)
        End Try
    End Sub

    Private Sub chcLogging_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            Me.btnApply.Enabled = Not Me.btnVerifyMDFSettings.Enabled And Not Me.btnVerifyeBSettings.Enabled

            Me.btnOK.Enabled = Me.btnApply.Enabled
        Catch ex As Exception
            Dim msg As String = String.Format("error in enabling save options {0}", ex.ToString)
            MsgBox(msg, MsgBoxStyle.Exclamation)
        End Try
    End Sub

    Private Sub rdoCustomizeeBSettings_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdoCustomizeeBSettings.CheckedChanged
        Try
            ' Manual mode enables the eB IP and port and all four MDF fields and disables the
            ' market combo and website label. rdoLoadeBAutomaticSettings_CheckedChanged sets the
            ' opposite states, so the two handlers keep the controls consistent; the eB user name
            ' and password boxes are left untouched in both.
            Me.txteBServerIP.Enabled = Me.rdoCustomizeeBSettings.Checked
            Me.txteBPortNumber.Enabled = Me.rdoCustomizeeBSettings.Checked
            Me.txtMDFUserName.Enabled = Me.rdoCustomizeeBSettings.Checked
            Me.txtMDFPassword.Enabled = Me.rdoCustomizeeBSettings.Checked
            Me.txtMDFServerIP.Enabled = Me.rdoCustomizeeBSettings.Checked
            Me.txtMDFServerPort.Enabled = Me.rdoCustomizeeBSettings.Checked
            Me.cmboSelecteBServer.Enabled = Not Me.rdoCustomizeeBSettings.Checked
            Me.lblViewWebsite.Enabled = Not Me.rdoCustomizeeBSettings.Checked


        Catch ex As Exception
            Dim msg As String = String.Format("error in enabling eB settings {0}", ex.ToString)
            MsgBox(msg, MsgBoxStyle.Exclamation)
        End Try
    End Sub

    Private Sub rdoLoadeBAutomaticSettings_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdoLoadeBAutomaticSettings.CheckedChanged
        Dim fileText As String
        Dim x As Integer
        Dim fileLines() As String
        Try
            If Me.rdoLoadeBAutomaticSettings.Checked Then
                ' Unchecking this button and checking the other one runs both change handlers
                ' again. The nested run of this handler sees Checked False and only performs the
                ' enable/disable block below, which returns the fields to manual mode.
                If loadCert = True Then
                    Me.rdoLoadeBAutomaticSettings.Checked = False
                    Me.rdoCustomizeeBSettings.Checked = True
                    MsgBox("Error please enter manually the eB servers settings!", MsgBoxStyle.Exclamation)
                ElseIf mkts Is Nothing Then
                    ' MKT.dat is a relative path and so is read from the current working
                    ' directory; a missing file throws and the Catch reports it.
                    fileText = System.IO.File.ReadAllText("MKT.dat")
                    fileLines = Split(fileText, vbNewLine)
                    x = 0
                    For i = 0 To fileLines.Length - 1
                        If (fileLines(i) <> "</" And Split(fileLines(i), ",").Length > 1) Then
                            x = x + 1
                        End If
                    Next
                    x = x - 1
                    ReDim mkts(x)
                    For i = 0 To x

                        mkts(i) = Split(fileLines(i), ",")
                        Me.cmboSelecteBServer.Items.Add(mkts(i)(0))
                    Next
                End If

            End If

            ' Runs in both directions of the toggle, so unchecking automatic mode also restores
            ' the manual-entry states.
            Me.txteBServerIP.Enabled = Not Me.rdoLoadeBAutomaticSettings.Checked
            Me.txteBPortNumber.Enabled = Not Me.rdoLoadeBAutomaticSettings.Checked
            Me.txtMDFUserName.Enabled = Not Me.rdoLoadeBAutomaticSettings.Checked
            Me.txtMDFPassword.Enabled = Not Me.rdoLoadeBAutomaticSettings.Checked
            Me.txtMDFServerIP.Enabled = Not Me.rdoLoadeBAutomaticSettings.Checked
            Me.txtMDFServerPort.Enabled = Not Me.rdoLoadeBAutomaticSettings.Checked
            Me.cmboSelecteBServer.Enabled = Me.rdoLoadeBAutomaticSettings.Checked
            Me.lblViewWebsite.Enabled = Me.rdoLoadeBAutomaticSettings.Checked
        Catch ex As Exception
            Dim msg As String = String.Format("error in loading the automatic eB settings {0}", ex.ToString)
            MsgBox(msg, MsgBoxStyle.Exclamation)
        End Try
    End Sub


#End Region

    Private Sub txtMDFServerPort_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtMDFServerPort.KeyDown
        Try
            If e.Shift = True Then
                e.Handled = True
            End If
        Catch ex As Exception
            Dim msg As String = String.Format("error in control input value {0}", ex.ToString)
            MsgBox(msg, MsgBoxStyle.Exclamation)
        End Try
    End Sub

    Private Sub txtMDFServerPort_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtMDFServerPort.KeyPress
        Try
            Dim charCode = Asc(e.KeyChar)
            If (charCode < 48 Or charCode > 57) And charCode <> 8 Then
                e.Handled = True
            End If
        Catch ex As Exception
            Dim msg As String = String.Format("error in control input value {0}", ex.ToString)
            MsgBox(msg, MsgBoxStyle.Exclamation)
        End Try
    End Sub

    Private Sub txtMDFServerIP_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtMDFServerIP.KeyDown
        ' Typing in the IP box marks the next text changes as user edits again, which undoes the
        ' suppression set by eB verification.
        filledByVerification = False
    End Sub
    Private Sub txtMDFServerIP_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtMDFServerIP.KeyUp
        filledByVerification = False
    End Sub

    Private Sub txtMDFServerIP_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtMDFServerIP.TextChanged
        Try
            ' Text written by eB verification is skipped, so the MDF verify button stays off and
            ' Apply can stay on.
            If Not Me.filledByVerification Then
                Me.btnVerifyMDFSettings.Enabled = True
                Me.btnApply.Enabled = False
                Me.btnOK.Enabled = Me.btnApply.Enabled
                If firstload Then
                    Me.lblMDFVerificationNotification.Text = "Click button"
                End If
            End If
        Catch ex As Exception
            Dim msg As String = String.Format("error in the process of server ip change {0}", ex.ToString)
            MsgBox(msg, MsgBoxStyle.Exclamation)
        End Try
    End Sub


    Private Sub cmboSelecteBServer_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmboSelecteBServer.SelectedIndexChanged
        Try
            ' With no selection the index is -1, so mkts(-1) throws and the Catch shows the error.
            ' A row with fewer than four fields throws before the IP and port are filled.
            Dim selectedeBServer = Me.cmboSelecteBServer.SelectedIndex

            ' based on selected eb , load the value in text boxes
            websiteURL = mkts(selectedeBServer)(3)
            ' For example, a fourth field of "site" (four characters) marks the row as having a
            ' website, while "" or "-" does not.
            If websiteURL.Length > 3 Then
                hasWebsite = True
                ' The label is given the new font before the old one is disposed, so the label
                ' never keeps a disposed font.
                Dim oldFont As Font = myFont
                myFont = New Font(lblViewWebsite.Font, FontStyle.Underline)
                Me.lblViewWebsite.Font = myFont
                If Not oldFont Is Nothing Then oldFont.Dispose()
                Me.lblViewWebsite.ForeColor = Color.Blue

            Else
                hasWebsite = False
                Dim oldFont As Font = myFont
                myFont = New Font(lblViewWebsite.Font, FontStyle.Regular)
                Me.lblViewWebsite.Font = myFont
                If Not oldFont Is Nothing Then oldFont.Dispose()
                Me.lblViewWebsite.ForeColor = Color.Black

            End If
            ' These assignments fire the eB TextChanged handlers, which turn on eB verification
            ' and turn off saving for the newly chosen server.
            Me.txteBServerIP.Text = mkts(selectedeBServer)(1)
            Me.txteBPortNumber.Text = mkts(selectedeBServer)(2)
        Catch ex As Exception
            Dim msg As String = String.Format("error in the process of choosing automatic settings for eB exchange connection {0}", ex.ToString)
            MsgBox(msg, MsgBoxStyle.Exclamation)
        End Try
    End Sub


    Private Sub txteBServerIP_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txteBServerIP.TextChanged
        Try
            ' Any change, including the combo fill and the values set during loading, requires the
            ' eB connection to be verified again before saving.
            Me.btnVerifyeBSettings.Enabled = True
            Me.btnApply.Enabled = False
            Me.btnOK.Enabled = Me.btnApply.Enabled
            If firstload = True Then
                Me.lbleBVerificationNotification.Text = "Click button"
            End If

        Catch ex As Exception
            Dim msg As String = String.Format("error in process of selecting automatic settings {0}", ex.ToString)
            MsgBox(msg, MsgBoxStyle.Exclamation)
        End Try
    End Sub

    Private Sub txteBPortNumber_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txteBPortNumber.TextChanged
        Try
            Me.btnVerifyeBSettings.Enabled = True
            Me.btnApply.Enabled = False
            Me.btnOK.Enabled = Me.btnApply.Enabled
            If firstload = True Then
                Me.lbleBVerificationNotification.Text = "Click button"
            End If

        Catch ex As Exception
            Dim msg As String = String.Format("error in the process of applying settings {0}", ex.ToString)
            MsgBox(msg, MsgBoxStyle.Exclamation)
        End Try
    End Sub


    Private Sub txteBPassword_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txteBPassword.TextChanged
        Try
            Me.btnVerifyeBSettings.Enabled = True
            Me.btnApply.Enabled = False
            Me.btnOK.Enabled = Me.btnApply.Enabled
            ' In automatic mode the MDF values come from eB verification, so a credential change
            ' turns off separate MDF verification until the eB side has been verified again.
            If Me.rdoLoadeBAutomaticSettings.Checked Then
                Me.btnVerifyMDFSettings.Enabled = False
            End If
            If firstload = True Then
                Me.lbleBVerificationNotification.Text = "Click button"
            End If

        Catch ex As Exception
            Dim msg As String = String.Format("error in control input value {0}", ex.ToString)
            MsgBox(msg, MsgBoxStyle.Exclamation)
        End Try
    End Sub

    Private Sub btnVerifyMDFSettings_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnVerifyMDFSettings.Click
        Try
            Me.lblMDFVerificationNotification.Text = "Working..."

            ' A new adapter is created on every click, and the WithEvents assignment attaches the
            ' authentication handler. The actual result arrives through
            ' MDFServer_MDFAuthenticationSucceed, so "Finished" here only means that the calls
            ' returned. mdfConfig is Nothing until an eB verification has succeeded.
            Me.MDFServer = AdapterFactory.GetMDFAdapter(False)
            MDFServer.Initialize(Me.mdfConfig)
            MDFServer.Authenticate()
            Me.lblMDFVerificationNotification.Text = "Finished"
        Catch ex As Exception
            Dim msg As String = String.Format("error in process of testing of the nice server mdf settings {0}", ex.ToString)
            MsgBox(msg, MsgBoxStyle.Exclamation)
        End Try
    End Sub

    Private Sub btnVerifyeBSettings_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnVerifyeBSettings.Click
        Try
            ' The button is disabled first so that the connection cannot be started twice, and
            ' DoEvents repaints the label before the blocking Connect call.
            Me.btnVerifyeBSettings.Enabled = False
            Me.lbleBVerificationNotification.Text = ""
            My.Application.DoEvents()

            Me.lbleBVerificationNotification.Text = "Processing please wait ..."
            My.Application.DoEvents()
            ' Must be set before the MDF fields are written below, otherwise their TextChanged
            ' handlers would treat the writes as user edits.
            Me.filledByVerification = True

            Dim adapter As ISystemAdapter
            adapter = AdapterFactory.GetSystemInstance


            adapter.UserName = Me.txteBUserName.Text
            adapter.Password = Me.txteBPassword.Text
            adapter.ServerIP = Me.txteBServerIP.Text
            adapter.ServerPort = Me.txteBPortNumber.Text
            adapter.UserType = "MARKETDATA"
            ' Connect returns "0" on failure; any other value is taken as success.
            If adapter.Connect <> "0" Then
                Me.mdfConfig = adapter.GetMDFAdapterSettings
                Dim activeMkts As String = adapter.GetMarketData

                ' Builds the market title map and writes the ticker files before the MDF fields
                ' are filled.
                Me.FillMKTs(adapter.GetTickersData, activeMkts)
                Me.txtMDFServerIP.Text = Me.mdfConfig.ServerURL
                Me.txtMDFServerPort.Text = Me.mdfConfig.ServerPort
                Me.txtMDFUserName.Text = Me.txteBUserName.Text
                Me.txtMDFPassword.Text = Me.txteBPassword.Text

                ' Writing the MDF user name and password above fired handlers that turned MDF
                ' verification back on, so it is turned off again here, after those writes, and
                ' Apply then follows it.
                Me.btnVerifyMDFSettings.Enabled = False

                My.Application.DoEvents()
                Me.btnApply.Enabled = Not Me.btnVerifyMDFSettings.Enabled

                Me.btnOK.Enabled = Me.btnApply.Enabled

                Me.lbleBVerificationNotification.Text = "Finished"
                Me.lblMDFVerificationNotification.Text = "Finished"
                Exit Sub
            End If

            ' On failure filledByVerification stays True, so port changes keep being ignored until
            ' the IP box receives a key event.
            Me.btnVerifyeBSettings.Enabled = True
            MsgBox("Failed to connect to the dowron eBr server! Please correct the configuration and test connection again!", MsgBoxStyle.Exclamation)
            Me.lbleBVerificationNotification.Text = "Click button"
        Catch ex As Exception
            MsgBox(ex.Message & ex.StackTrace, MsgBoxStyle.OkOnly)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the form values into both configuration files. Errors are shown here; the result is
    ''' True only when both files were saved.
    ''' </summary>
    Private Function ApplySettings() As Boolean

        Try
            Dim myDoc As New XmlDocument()
            Dim listNode As XmlElement
            ' Keys are matched on the first attribute by position, while Form1_Load looks them up
            ' by the name "key", so the key attribute must come first and the value second.
            ' Startup entries with other keys are left unchanged.
            If installConfigFile <> "" And installConfigFile <> Nothing Then
                myDoc.Load(installConfigFile)
                listNode = myDoc.DocumentElement.Item("startup")

                For i = 0 To listNode.ChildNodes.Count - 1
                    If listNode.ChildNodes(i).Name <> "administrator" Then
                        Dim settingKey As String = listNode.ChildNodes(i).Attributes.Item(0).Value
                        If settingKey = "eBServerURL" Then
                            listNode.ChildNodes(i).Attributes(1).Value = Me.txteBServerIP.Text
                        ElseIf settingKey = "eBServerUser" Then
                            listNode.ChildNodes(i).Attributes(1).Value = Me.txteBUserName.Text
                        ElseIf settingKey = "eBServerPassword" Then
                            listNode.ChildNodes(i).Attributes(1).Value = Me.txteBPassword.Text
                        ElseIf settingKey = "eBServerPort" Then
                            listNode.ChildNodes(i).Attributes(1).Value = Me.txteBPortNumber.Text
                        ElseIf settingKey = "BridgeServerIP" Then
                            listNode.ChildNodes(i).Attributes(1).Value = Me.txtMDFServerIP.Text
                        ElseIf settingKey = "BridgeServerPort" Then
                            listNode.ChildNodes(i).Attributes(1).Value = Me.txtMDFServerPort.Text
                        ElseIf settingKey = "BridgeServerUser" Then
                            listNode.ChildNodes(i).Attributes(1).Value = Me.txtMDFUserName.Text
                        ElseIf settingKey = "BridgeServerPassword" Then
                            listNode.ChildNodes(i).Attributes(1).Value = Me.txtMDFPassword.Text
                        End If
                    End If

                Next
                Dim listNodeCol As XmlElement
                listNodeCol = myDoc.DocumentElement.Item("replaytestsheets")


                ' Uses the same lookup as Form1_Load, so providers must again be the first child.
                ' Only the value attributes of the two logging entries are rewritten; the log file
                ' names are not.
                For i = 0 To listNodeCol.ChildNodes.Count - 1
                    If listNodeCol.ChildNodes(i).Name.ToUpper = "providers".ToUpper Then

                        For j = 0 To listNodeCol.FirstChild.ChildNodes.Count - 1
                            Select Case listNodeCol.FirstChild.ChildNodes(j).Attributes("name").Value.ToUpper

                                Case "OrdersLogging".ToUpper
                                    If chcMDFMsgLogging.Checked = False Then
                                        listNodeCol.FirstChild.ChildNodes(j).Attributes("value").Value = "False"
                                    Else

                                        listNodeCol.FirstChild.ChildNodes(j).Attributes("value").Value = "True"
                                    End If
                                Case "MarketDataLogging".ToUpper
                                    If chcMDFDataLogging.Checked = False Then
                                        listNodeCol.FirstChild.ChildNodes(j).Attributes("value").Value = "False"
                                    Else

                                        listNodeCol.FirstChild.ChildNodes(j).Attributes("value").Value = "True"
                                    End If
                            End Select
                        Next
                        Exit For
                    End If

                Next

                ' The install file is written completely before the trader file is touched.
                myDoc.Save(installConfigFile)
            End If


            If traderConfigFile <> "" Then
                ' myDoc is reused; Load replaces the install document, which has already been
                ' saved.
                myDoc.Load(traderConfigFile)
                listNode = myDoc.DocumentElement.Item("startup")

                ' Only the four eB keys are written into the trader file; its bridge entries and
                ' orders log setting are left as they are.
                For i = 0 To listNode.ChildNodes.Count - 1
                    If listNode.ChildNodes(i).Name <> "administrator" Then
                        Dim settingKey As String = listNode.ChildNodes(i).Attributes.Item(0).Value
                        If settingKey = "eBServerURL" Then
                            listNode.ChildNodes(i).Attributes(1).Value = Me.txteBServerIP.Text
                        ElseIf settingKey = "eBServerUser" Then
                            listNode.ChildNodes(i).Attributes(1).Value = Me.txteBUserName.Text
                        ElseIf settingKey = "eBServerPassword" Then
                            listNode.ChildNodes(i).Attributes(1).Value = Me.txteBPassword.Text
                        ElseIf settingKey = "eBServerPort" Then
                            listNode.ChildNodes(i).Attributes(1).Value = Me.txteBPortNumber.Text
                        End If
                    End If

                Next
                myDoc.Save(traderConfigFile)
            End If
            MsgBox("Settings saved")
            Return True

        Catch ex As Exception
            ' A failure keeps whatever was saved before it, which may be the first file without
            ' the second, and "Settings saved" is not shown. The False result keeps the window open
            ' and the save buttons enabled.
            MsgBox("error loading configuration file to update the list", MsgBoxStyle.Exclamation)
            Return False
        End Try


    End Function

    Private Sub txteBUserName_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txteBUserName.TextChanged
        Try
            Me.btnVerifyeBSettings.Enabled = True
            Me.btnApply.Enabled = False
            Me.btnOK.Enabled = Me.btnApply.Enabled
            ' Same rule as for the eB password: in automatic mode a changed user name requires eB
            ' verification before the MDF side can be verified.
            If Me.rdoLoadeBAutomaticSettings.Checked Then
                Me.btnVerifyMDFSettings.Enabled = False
            End If
            If firstload = True Then
                Me.lbleBVerificationNotification.Text = "Click button"
            End If

        Catch ex As Exception
            Dim msg As String = String.Format("error in control input definitions {0}", ex.ToString)
            MsgBox(msg, MsgBoxStyle.Exclamation)
        End Try
    End Sub

    Private Sub txtMDFUserName_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtMDFUserName.TextChanged
        Try
            ' Does not check filledByVerification, so eB verification writing this field turns MDF
            ' verification on; btnVerifyeBSettings_Click turns it off again afterwards.
            Me.btnVerifyMDFSettings.Enabled = True
            Me.btnApply.Enabled = False
            Me.btnOK.Enabled = Me.btnApply.Enabled
        Catch ex As Exception
            Dim msg As String = String.Format("error in control input values {0}", ex.ToString)
            MsgBox(msg, MsgBoxStyle.Exclamation)
        End Try
    End Sub

    Private Sub txtMDFPassword_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtMDFPassword.TextChanged
        Try
            Me.btnVerifyMDFSettings.Enabled = True
            Me.btnApply.Enabled = False
            Me.btnOK.Enabled = Me.btnApply.Enabled
        Catch ex As Exception
            Dim msg As String = String.Format("error in control input values {0}", ex.ToString)
            MsgBox(msg, MsgBoxStyle.Exclamation)
        End Try
    End Sub

    Private Sub lblViewWebsite_MouseEnter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblViewWebsite.MouseEnter
        Try
            If hasWebsite = True Then
                ' Shows the selected row's URL. Rows without a website get a hint only when the
                ' combo's selected text is longer than one character.
                ToolTip1.SetToolTip(lblViewWebsite, mkts(Me.cmboSelecteBServer.SelectedIndex)(3))
                ' Sets the cursor of the whole form, not just the label; MouseLeave restores the
                ' arrow.
                Me.Cursor = Cursors.Hand
            Else
                If Me.cmboSelecteBServer.SelectedText.Length > 1 Then
                    ToolTip1.SetToolTip(lblViewWebsite, "Not a web based server,select by clicking")
                End If

            End If
            ToolTip1.Active = True
        Catch ex As Exception
            Dim msg As String = String.Format("error in the process of creating tooltip {0}", ex.ToString)
            MsgBox(msg, MsgBoxStyle.Exclamation)
        End Try
    End Sub

    Private Sub lblViewWebsite_MouseHover(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblViewWebsite.MouseHover
        Try
            If hasWebsite = True Then
                Me.Cursor = Cursors.Hand
            End If
        Catch ex As Exception
            Dim msg As String = String.Format("error in the process of hovering capture {0}", ex.ToString)
            MsgBox(msg, MsgBoxStyle.Exclamation)
        End Try
    End Sub
    Private Sub lblViewWebsite_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblViewWebsite.MouseLeave
        Try
            If hasWebsite = True Then
                Me.Cursor = Cursors.Arrow
            End If
        Catch ex As Exception
            Dim msg As String = String.Format("error in the process of hovering capture {0}", ex.ToString)
            MsgBox(msg, MsgBoxStyle.Exclamation)
        End Try
    End Sub

    Private Sub lblViewWebsite_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblViewWebsite.Click
        Try
            If hasWebsite = True Then
                ' Process.Start hands the URL to the shell, which opens it with the default
                ' handler for that address.
                System.Diagnostics.Process.Start(websiteURL)
            End If
        Catch ex As Exception
            Dim msg As String = String.Format("error in opening eBdown connection {0}", ex.ToString)
            MsgBox(msg, MsgBoxStyle.Exclamation)
        End Try
    End Sub

    Private Sub txtMDFServerPort_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtMDFServerPort.TextChanged
        Try
            ' The flag is cleared only by key events in txtMDFServerIP, so after an eB
            ' verification, port edits do not turn MDF verification on until the IP box has been
            ' typed in.
            If Me.filledByVerification = True Then
                Exit Sub
            End If
            Me.btnVerifyMDFSettings.Enabled = True

            Me.btnApply.Enabled = False
            Me.btnOK.Enabled = Me.btnApply.Enabled
            If firstload = True Then
                Me.lblMDFVerificationNotification.Text = "Click button"
            End If
        Catch ex As Exception
            Dim msg As String = String.Format("error in the process of settings changes settings {0}", ex.ToString)
            MsgBox(msg, MsgBoxStyle.Exclamation)
        End Try
    End Sub

    ''' <summary>
    ''' Invoke runs MDFAuthenticationInvoked on the thread that owns the form and blocks the raising
    ''' thread until it finishes, so the controls are updated on that thread whatever thread raises
    ''' the event.
    ''' </summary>
    Private Delegate Sub MDFAuthenticationCallBack(ByVal MDFAuthentication As Boolean)
    Private Sub MDFServer_MDFAuthenticationSucceed(ByVal sender As Object, ByVal MDFAuthentication As Boolean) Handles MDFServer.MDFAuthenticationSucceed
        Try
            Me.Invoke(New MDFAuthenticationCallBack(AddressOf MDFAuthenticationInvoked), New Object() {MDFAuthentication})
        Catch ex As Exception
            Dim msg As String = String.Format("error in the mdf exchange authentication process {0}", ex.ToString)
            MsgBox(msg, MsgBoxStyle.Exclamation)
        End Try

    End Sub
    ''' <summary>
    ''' Re-enables the form and sets the buttons from the result: on success MDF verification is
    ''' off, and Apply turns on only if eB verification is also off. Exceptions are rethrown and
    ''' reach the caller of Invoke, where the Catch in MDFServer_MDFAuthenticationSucceed shows
    ''' them.
    ''' </summary>
    Private Sub MDFAuthenticationInvoked(ByVal MDFAuthentication As Boolean)
        Try
            Me.Enabled = True
            Me.btnVerifyMDFSettings.Enabled = Not MDFAuthentication
            Me.btnApply.Enabled = Not Me.btnVerifyeBSettings.Enabled And MDFAuthentication
            Me.btnOK.Enabled = Me.btnApply.Enabled
            If MDFAuthentication Then
                Me.lblMDFVerificationNotification.Text = "Finished"
                Me.MDFServer.Finalize()
            Else
                MsgBox("Not authorized", MsgBoxStyle.Exclamation)
                Me.lblMDFVerificationNotification.Text = "Click button"
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Splits on carriage returns only. Lines with more than four comma fields map field 0,
    ''' converted with CInt, to field 2; for example, "7,X,Equities,a,b" stores 7 → "Equities". A
    ''' non-numeric id, or an id already present (Hashtable.Add throws), is logged to the console
    ''' and skipped, so the first title for an id wins.
    ''' </summary>
    Public Sub FillMKTs(ByVal mkts As String)
        Dim lines() As String = mkts.Split(ControlChars.Cr)
        Dim parts() As String
        Try
            For i = 0 To lines.Length - 1
                parts = lines(i).Split(","c)
                If parts.Length > 4 Then
                    Try
                        marketTitles.Add(CInt(parts(0)), parts(2))
                        Console.WriteLine("market: " & parts(2))
                    Catch ex As Exception
                        Console.WriteLine(ex.ToString)
                    End Try
                End If
            Next
        Catch ex As Exception
            Console.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Fills the market titles, saves the raw ticker data, then rebuilds one CSV file per market
    ''' title. Records are separated by "&lt;/" and fields by commas.
    ''' </summary>
    Private Sub FillMKTs(ByVal tickersData As String, ByVal activeMkts As String)
        Dim tickerLines() As String
        Dim parts() As String
        Try
            Try
                FillMKTs(activeMkts)
            Catch ex As Exception
            End Try
            tickerLines = Split(tickersData, "</")
            Try
                ' The same raw data goes to three files in the current working directory; write
                ' failures are ignored.
                System.IO.File.WriteAllText("Tickers.dat", tickersData)
                System.IO.File.WriteAllText("TickersBackup.dat", tickersData)
                System.IO.File.WriteAllText("TickersLast.dat", tickersData)
            Catch ex As Exception
            End Try
            Dim basePath As String = GetTraderConfigFolder()
            ' For example, a base folder "C:\App\" and a ConfigFolder value "Main.xml" give the
            ' data folder "C:\App\Main"; a registry value of "None" gives a folder named "None".
            Dim folderName As String = Split(GetConfigFolder(), ".")(0)
            Dim dataFolder As String = Path.Combine(basePath, folderName)
            If Not Directory.Exists(dataFolder) Then
                Directory.CreateDirectory(dataFolder)
            End If
            ' The full path is normalized to end in exactly one separator, so the prefix check
            ' below accepts "C:\App\Main\x.csv" but rejects a sibling such as
            ' "C:\App\Main2\x.csv".
            Dim dataRoot As String = Path.GetFullPath(dataFolder).TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar) & Path.DirectorySeparatorChar
            Try
                ' Rows are appended below, so these three files are removed first to avoid
                ' duplicates; CSVs for other titles are not removed. A missing file makes Kill
                ' throw, which is ignored.
                Kill(Path.Combine(dataFolder, "Equities.csv"))
            Catch ex As Exception
            End Try
            Try
                Kill(Path.Combine(dataFolder, "Bonds.csv"))
            Catch ex As Exception
            End Try
            Try
                Kill(Path.Combine(dataFolder, "Indices.csv"))
            Catch ex As Exception
            End Try
            For i = 0 To tickerLines.Length - 1
                Try
                    parts = Split(tickerLines(i), ",")
                    ' Short records are not tickers; a record whose first field contains "DATE"
                    ' overwrites MarketDate.dat, so the last such record wins.
                    If parts.Length <= 3 Then
                        If InStr(parts(0), "DATE") <> 0 Then
                            System.IO.File.WriteAllText("MarketDate.dat", tickerLines(i))
                        End If
                        Continue For
                    End If
                    ' Ticker records need at least 27 fields because field 24 holds the market id.
                    If parts.Length < 27 Then
                        Continue For
                    End If
                    Console.WriteLine("market id: " & parts(24))
                    Console.WriteLine("market title: " & marketTitles(CInt(parts(24))))
                    ' For example, field 21 "ABC", field 1 "123" and field 3 "Name" give the line
                    ' "ABC,123,Name,123,0".
                    Dim tickerLine As String = parts(21) & "," & parts(1) & "," & parts(3) & "," & parts(1) & ",0"
                    ' An id missing from marketTitles yields Nothing, and Nothing + ".csv" is just
                    ' ".csv", so such rows go to a file named ".csv" in the data folder.
                    Dim csvPath As String = Path.GetFullPath(Path.Combine(dataFolder, CStr(marketTitles(CInt(parts(24))) + ".csv")))
                    ' A title containing ".." or a rooted path would resolve outside the data
                    ' folder; such rows are skipped.
                    If Not csvPath.StartsWith(dataRoot, StringComparison.OrdinalIgnoreCase) Then
                        Continue For
                    End If
                    ' The writer opens in append mode for each row and is closed right after; any
                    ' failure only skips that record.
                    Dim writer As New StreamWriter(csvPath, True)
                    writer.WriteLine(tickerLine)
                    writer.Close()
                Catch ex As Exception
                End Try
            Next
        Catch ex As Exception
            MsgBox("error in saving the tickers data", MsgBoxStyle.Exclamation)
        End Try
    End Sub

    Private Sub tabNSeBConfig_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles tabNSeBConfig.KeyDown
        Try
            ' Escape closes the window without saving.
            If e.KeyCode = Keys.Escape Then
                Me.Close()
            End If

        Catch ex As Exception
            Dim msg As String = String.Format("error in the escape key interpretation {0}", ex.ToString)
            MsgBox(msg, MsgBoxStyle.Exclamation)
        End Try

    End Sub

#Region "Loading providers certificates functions"
    ''' <summary>
    ''' Has no As clause, so it returns Object. It reads ConfigFolder from the native key, returns
    ''' "None" when the value is absent and "" when the key cannot be opened. Form1_Load uses the
    ''' result as the file part of installConfigFile, and FillMKTs uses it to name the data folder.
    ''' </summary>
    Private Function GetConfigFolder()
        Try
            Dim eBr As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\\Zag\Tech\TaltaLor\BridgeServer", False)
            Dim registryValue As String = eBr.GetValue("ConfigFolder", "None")
            eBr.Close()
            Return registryValue
        Catch ex As Exception
            MsgBox("error reading eBr registry HKEY_LOCAL_MACHINE\SOFTWARE\TelreRex\BridgeServer", MsgBoxStyle.Exclamation)
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Reads ConfigFolder from the WOW6432Node key, with a fixed default folder when the value is
    ''' absent and "" when the key cannot be opened; Form1_Load appends the result to the trader
    ''' path.
    ''' </summary>
    Private Function GetMDFconfigXML()
        Try
            Dim eBr As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\\WOW6432Node\\Zag\Tech\TaltaLor\BridgeServer", False)
            Dim registryValue As String = eBr.GetValue("ConfigFolder", "C:\Program Files\Zag\TaltaLor\Config")
            eBr.Close()
            Return registryValue
        Catch ex As Exception
            MsgBox("error reading eBr registry HKEY_LOCAL_MACHINE\SOFTWARE\WOW6432Node\TelreRex\BridgeServer", MsgBoxStyle.Exclamation)
            Return ""
        End Try
    End Function
#End Region


    Private Sub GroupBox1_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GroupBox1.Enter

    End Sub
End Class
