Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports System.Xml
Imports Microsoft.VisualBasic.ApplicationServices

''' <summary>
''' Runs the settings program's Form1 as its start does, on copies of the shipped settings files
''' whose places come from Mono's registry, against the stand-in servers.
''' </summary>
<Collection("Trading server")>
Public Class SettingsProgramTests
    Implements IDisposable

    ''' <summary>
    ''' The shipped settings are looked up beside the stubs folder's parent, under
    ''' 003_SolneRa/config.
    ''' </summary>
    Private Shared ReadOnly Shipped As String = Path.Combine(Directory.GetParent(StandIn.StubsFolder).FullName, "003_SolneRa", "config")
    ''' <summary>
    ''' This is Shared, so every test of the class in this process works in the same temp folder.
    ''' </summary>
    Private Shared ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "SolneRaTests" & Process.GetCurrentProcess().Id)
    Private ReadOnly m_Servers As TradingServer
    ''' <summary>
    ''' Field initializers run before the constructor body, so this captures the folder before the
    ''' constructor changes it. Dispose restores it.
    ''' </summary>
    Private ReadOnly m_WorkingFolder As String = Environment.CurrentDirectory
    ''' <summary>
    ''' A fresh instance per test answers every box with OK and collects only this test's texts.
    ''' </summary>
    Private ReadOnly m_Boxes As New MessageBoxes

    Shared Sub New()
        ' The shared constructor sets this before any test runs, so Mono's registry is read from
        ' and written to the temp folder.
        Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", Path.Combine(Folder, "registry"))
    End Sub

    ''' <summary>
    ''' xUnit passes the collection's TradingServer. The config is copied anew and the registry
    ''' rebuilt for every test, so saves by one test do not reach the next.
    ''' </summary>
    Public Sub New(ByVal servers As TradingServer)
        m_Servers = servers
        m_Servers.Use()
        CopyFolder(Shipped, Path.Combine(Folder, "config"))
        ' registry.sh receives the registry folder and the copied config folder as its two
        ' arguments.
        Process.Start("bash", String.Format("""{0}"" ""{1}"" ""{2}""", Path.Combine(Shipped, "registry.sh"), Path.Combine(Folder, "registry"), Path.Combine(Folder, "config"))).WaitForExit()
        Environment.SetEnvironmentVariable("localappdata", Path.Combine(Folder, "config"))
        ' The ticker and CSV files checked later are relative paths, so they land in the copied
        ' config folder.
        Environment.CurrentDirectory = Path.Combine(Folder, "config")
    End Sub

    Private Shared Sub CopyFolder(ByVal source As String, ByVal target As String)
        ' Deleting first makes the copy exact. Otherwise files left by an earlier test would
        ' survive.
        If Directory.Exists(target) Then Directory.Delete(target, True)
        For Each file As String In Directory.GetFiles(source, "*", SearchOption.AllDirectories)
            ' The source prefix is cut off and the target put in its place. For example,
            ' source/Main/x.csv becomes target/Main/x.csv.
            Dim copy As String = target & file.Substring(source.Length)
            Directory.CreateDirectory(Path.GetDirectoryName(copy))
            IO.File.Copy(file, copy)
        Next
    End Sub

    ''' <summary>
    ''' Starts Form1 with these command-line arguments.
    ''' </summary>
    Private Function Open(ParamArray args() As String) As Form
        ' The project's My.Application object is read through its non-public property, and its
        ' internal command-line collection is then replaced. The form therefore sees these
        ' arguments without a new process.
        Dim application As Object = GetType(SolneRa.Form1).Assembly.GetType("SolneRa.My.MyProject").GetProperty("Application", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing)
        GetType(ConsoleApplicationBase).GetProperty("InternalCommandLine", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(application, New ObjectModel.ReadOnlyCollection(Of String)(args))
        Dim form As New SolneRa.Form1()
        form.Show()
        ' DoEvents runs the messages queued by Show, including Load, before the test reads any
        ' control.
        Windows.Forms.Application.DoEvents()
        Return form
    End Function

    Private Shared Function Text(ByVal form As Form, ByVal name As String) As String
        Return MessageBoxes.Find(Of Control)(form, name).Text
    End Function

    ''' <summary>
    ''' Clicks a button, also one that the form's design keeps hidden.
    ''' </summary>
    Private Shared Sub Click(ByVal form As Form, ByVal name As String)
        ' Calling OnClick directly runs the handlers whether or not the button is visible.
        ' DoEvents then runs work the handler posted.
        MessageBoxes.Raise(MessageBoxes.Find(Of Button)(form, name), "OnClick", EventArgs.Empty)
        Windows.Forms.Application.DoEvents()
    End Sub

    Private Shared Sub VerifyExchangeAs(ByVal form As Form, ByVal user As String, ByVal password As String)
        MessageBoxes.Find(Of TextBox)(form, "txteBUserName").Text = user
        MessageBoxes.Find(Of TextBox)(form, "txteBPassword").Text = password
        Click(form, "btnVerifyeBSettings")
    End Sub

    Private Shared Function Enabled(ByVal form As Form, ByVal name As String) As Boolean
        Return MessageBoxes.Find(Of Control)(form, name).Enabled
    End Function

    Private Shared Function Setting(ByVal file As String, ByVal key As String) As String
        Dim document As New XmlDocument()
        document.Load(Path.Combine(Folder, "config", file))
        ' The first element whose key or name attribute matches is used. Its second attribute is
        ' returned, so the key or name must come first in the element.
        Return document.SelectSingleNode(String.Format("//*[@key='{0}' or @name='{0}']", key)).Attributes(1).Value
    End Function

    <Fact>
    Public Sub LoadShowsTheFilesValuesWithSavingOff()
        Dim form As Form = Open()
        Assert.Equal({"vendor.example", "80", "trader", "secret"}, {Text(form, "txteBServerIP"), Text(form, "txteBPortNumber"), Text(form, "txteBUserName"), Text(form, "txteBPassword")})
        Assert.Equal({"127.0.0.1", "7010", "trader", "secret"}, {Text(form, "txtMDFServerIP"), Text(form, "txtMDFServerPort"), Text(form, "txtMDFUserName"), Text(form, "txtMDFPassword")})
        Assert.True(MessageBoxes.Find(Of CheckBox)(form, "chcMDFMsgLogging").Checked)
        Assert.False(MessageBoxes.Find(Of CheckBox)(form, "chcMDFDataLogging").Checked)
        Assert.Equal({"OrdersMessages.log", "MarketData.log", "Orders.log"}, {Text(form, "lblMDFMsgLogFile"), Text(form, "lblMDFDataLogFile"), Text(form, "lblOrdersLogFile")})
        ' Right after loading nothing has changed, so Apply and OK stay disabled.
        Assert.False(Enabled(form, "btnApply"))
        Assert.False(Enabled(form, "btnOK"))
        form.Close()

        ' A folder on the command line takes the place of the registry's folder, and is stored
        ' there for the next start.
        Dim other As String = Path.Combine(Folder, "other")
        CopyFolder(Shipped, other)
        IO.File.WriteAllText(Path.Combine(other, "Main.xml"), IO.File.ReadAllText(Path.Combine(other, "Main.xml")).Replace("vendor.example", "other.example"))
        ' Passing the other folder as the only argument makes the form read its Main.xml.
        form = Open(other)
        Assert.Equal("other.example", Text(form, "txteBServerIP"))
        form.Close()
        ' Opening again with no argument still shows the other folder's value, because that folder
        ' was stored for the next start.
        form = Open()
        Assert.Equal("other.example", Text(form, "txteBServerIP"))
        form.Close()
    End Sub

    <Fact>
    Public Sub VerifyingTheExchangeSettingsFillsTheFeedServerAndWritesTheTickers()
        Dim form As Form = Open()
        VerifyExchangeAs(form, "viewer", "look")
        ' A successful exchange check fills the feed fields with the local server's feed port and
        ' the same credentials.
        Assert.Equal({"127.0.0.1", m_Servers.FeedPort.ToString(), "viewer", "look"}, {Text(form, "txtMDFServerIP"), Text(form, "txtMDFServerPort"), Text(form, "txtMDFUserName"), Text(form, "txtMDFPassword")})
        Assert.Equal("Finished", Text(form, "lbleBVerificationNotification"))
        Assert.True(Enabled(form, "btnApply"))
        For Each file As String In {"Tickers.dat", "TickersBackup.dat", "TickersLast.dat"}
            ' The three ticker files are read from the current folder, which is the copied config.
            Assert.Contains(",COMI,101,", IO.File.ReadAllText(file))
        Next
        Assert.StartsWith("DATE,", IO.File.ReadAllText("MarketDate.dat"))
        Assert.Equal({"COMI,EGX,Commercial Bank,EGX,0", "ETEL,EGX,Telecom Egypt,EGX,0"}, IO.File.ReadAllLines(Path.Combine("Main", "Equities.csv")))
        Assert.Equal({"TB26,BND,Treasury Bond 2026,BND,0"}, IO.File.ReadAllLines(Path.Combine("Main", "Bonds.csv")))

        MessageBoxes.Find(Of TextBox)(form, "txteBPassword").Text = "wrong"
        Click(form, "btnVerifyeBSettings")
        ' A wrong password shows a "Failed to connect" box. The check button is enabled again and
        ' Apply is disabled.
        Assert.Contains("Failed to connect", m_Boxes.Texts.Last())
        Assert.True(Enabled(form, "btnVerifyeBSettings"))
        Assert.False(Enabled(form, "btnApply"))
        form.Close()
    End Sub

    <Fact>
    Public Sub VerifyingTheFeedSettingsLogsInToTheFeedServer()
        Dim form As Form = Open()
        Click(form, "btnVerifyMDFSettings")
        ' Before an exchange check, checking the feed with the shipped settings is refused with
        ' "Not authorized".
        Assert.Equal("Not authorized", m_Boxes.Texts.Last())
        Assert.False(Enabled(form, "btnApply"))

        Click(form, "btnVerifyeBSettings")
        Dim messages As Integer = m_Boxes.Texts.Count
        Click(form, "btnVerifyMDFSettings")
        Assert.Equal("Finished", Text(form, "lblMDFVerificationNotification"))
        Assert.False(Enabled(form, "btnVerifyMDFSettings"))
        Assert.True(Enabled(form, "btnApply"))
        ' After the exchange check, the feed check succeeds without showing any box, so the count
        ' of texts is unchanged.
        Assert.Equal(messages, m_Boxes.Texts.Count)
        form.Close()
    End Sub

    <Fact>
    Public Sub ApplyAndOkSaveBothFiles()
        Dim form As Form = Open()
        VerifyExchangeAs(form, "viewer", "look")
        ' A save that fails keeps the window open and saving possible.
        Dim trader As String = Path.Combine(Folder, "config", "TaltaLorBridgeServer.xml", "Trader.xml")
        ' Moving Trader.xml away makes saving fail. It is moved back before the next save.
        IO.File.Move(trader, trader & ".away")
        Click(form, "btnApply")
        Click(form, "btnOK")
        ' The failed save shows this text and leaves the form open with Apply still enabled.
        Assert.Equal("error loading configuration file to update the list", m_Boxes.Texts.Last())
        Assert.True(form.Visible)
        Assert.True(Enabled(form, "btnApply"))
        IO.File.Move(trader & ".away", trader)

        ' The data-logging box is stored as MarketDataLogging and the message-logging box as
        ' OrdersLogging, as the expected values below show.
        MessageBoxes.Find(Of CheckBox)(form, "chcMDFDataLogging").Checked = True
        MessageBoxes.Find(Of CheckBox)(form, "chcMDFMsgLogging").Checked = False
        Click(form, "btnApply")
        ' Apply saves both files but keeps the form open.
        Assert.Equal("Settings saved", m_Boxes.Texts.Last())
        Assert.True(form.Visible)
        Assert.Equal({"viewer", "look", "viewer", "look", m_Servers.FeedPort.ToString(), "True", "False"},
                     {"eBServerUser", "eBServerPassword", "BridgeServerUser", "BridgeServerPassword", "BridgeServerPort", "MarketDataLogging", "OrdersLogging"}.Select(Function(key) Setting("Main.xml", key)))
        Assert.Equal({"viewer", "look", "Orders.log"}, {"eBServerUser", "eBServerPassword", "OrdersLogFile"}.Select(Function(key) Setting(Path.Combine("TaltaLorBridgeServer.xml", "Trader.xml"), key)))

        MessageBoxes.Find(Of CheckBox)(form, "chcMDFMsgLogging").Checked = True
        ' Changing a box enables OK again after Apply, and OK saves and hides the form.
        Assert.True(Enabled(form, "btnOK"))
        Click(form, "btnOK")
        Assert.Equal("True", Setting("Main.xml", "OrdersLogging"))
        Assert.False(form.Visible)
    End Sub

    <Fact>
    Public Sub CancelAndEscapeCloseWithoutSaving()
        ' The file is read before any form opens, so any later write by Cancel or Escape would
        ' show as a difference.
        Dim before As String = IO.File.ReadAllText(Path.Combine(Folder, "config", "Main.xml"))
        Dim form As Form = Open()
        MessageBoxes.Find(Of TextBox)(form, "txteBUserName").Text = "viewer"
        ' Cancel hides the form even though a field was edited.
        Click(form, "btnCancel")
        Assert.False(form.Visible)

        form = Open()
        ' Escape handled on the tab control closes the form as Cancel does.
        MessageBoxes.Raise(MessageBoxes.Find(Of TabControl)(form, "tabNSeBConfig"), "OnKeyDown", New KeyEventArgs(Keys.Escape))
        Assert.False(form.Visible)
        Assert.Equal(before, IO.File.ReadAllText(Path.Combine(Folder, "config", "Main.xml")))
    End Sub

    <Fact>
    Public Sub PortBoxesTakeDigitsOnlyAndAutomaticSettingsFallBackToManualEntry()
        Dim form As Form = Open()
        For Each box As String In {"txteBPortNumber", "txtMDFServerPort"}
            Dim refused As New List(Of Char)
            ' The keys are '7', 'a', space, '.' and backspace (ChrW(8)). Only 'a', space and '.'
            ' are refused, so digits and backspace pass.
            For Each key As Char In "7a ." & ChrW(8)
                Dim typed As New KeyPressEventArgs(key)
                MessageBoxes.Raise(MessageBoxes.Find(Of TextBox)(form, box), "OnKeyPress", typed)
                If typed.Handled Then refused.Add(key)
            Next
            Assert.Equal("a .", New String(refused.ToArray()))
        Next

        ' Choosing automatic settings fails here. The form shows this box and switches back to
        ' manual entry with the server field enabled.
        MessageBoxes.Find(Of RadioButton)(form, "rdoLoadeBAutomaticSettings").Checked = True
        Assert.Equal("Error please enter manually the eB servers settings!", m_Boxes.Texts.Last())
        Assert.True(MessageBoxes.Find(Of RadioButton)(form, "rdoCustomizeeBSettings").Checked)
        Assert.True(Enabled(form, "txteBServerIP"))
        form.Close()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        m_Boxes.Dispose()
        ' The temp config is left in place, since the next test's constructor deletes and copies
        ' it again.
        Environment.CurrentDirectory = m_WorkingFolder
    End Sub
End Class
