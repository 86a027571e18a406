Imports System.Collections.Concurrent
Imports System.Reflection
Imports System.Runtime.ExceptionServices
Imports System.Threading

''' <summary>
''' Runs each test on one UI thread, as the program runs, against the ECU stand-in on this
''' machine, and answers the dialogs and message boxes the program shows.
''' </summary>
Public Module Ui
    Public Const EcuPort As Integer = 50311
    Public ReadOnly Messages As New List(Of String)
    Public Ecu As TestEcu

    Private ReadOnly work As New BlockingCollection(Of Action)
    Private ReadOnly handlers As New List(Of KeyValuePair(Of Type, Action(Of Form)))
    Private ReadOnly messageBoxType As Type = GetType(MessageBox).GetNestedType("MessageBoxForm", BindingFlags.NonPublic)
    Private ReadOnly dialogFormType As Type = GetType(CommonDialog).GetNestedType("DialogForm", BindingFlags.NonPublic)
    Private ReadOnly unanswered As New Dictionary(Of Form, Integer)
    Private watcher As System.Windows.Forms.Timer

    Sub New()
        Environment.SetEnvironmentVariable("ELLAREN_COMPORTS", "COM7=127.0.0.1:" & EcuPort)
        Dim t As New Thread(AddressOf [Loop])
        t.IsBackground = True
        t.SetApartmentState(ApartmentState.STA)
        t.Start()
    End Sub

    Private Sub [Loop]()
        watcher = New System.Windows.Forms.Timer
        watcher.Interval = 50
        AddHandler watcher.Tick, AddressOf Watch
        watcher.Start()
        For Each body As Action In work.GetConsumingEnumerable()
            body()
        Next
    End Sub

    ''' <summary>The main window, as the program's My.Forms holds it.</summary>
    Public ReadOnly Property Main() As Form1
        Get
            Return Global.EllaRen.My.MyProject.Forms.Form1
        End Get
    End Property

    ''' <summary>Runs a test body on the UI thread with the main window shown.</summary>
    Public Sub Run(ByVal body As Action)
        Dim failure As ExceptionDispatchInfo = Nothing
        Dim done As New ManualResetEventSlim
        work.Add(Sub()
                     Try
                         Messages.Clear()
                         handlers.Clear()
                         If Not Main.Visible Then Main.Show()
                         body()
                     Catch ex As Exception
                         failure = ExceptionDispatchInfo.Capture(ex)
                     Finally
                         done.Set()
                     End Try
                 End Sub)
        done.Wait()
        If failure IsNot Nothing Then failure.Throw()
    End Sub

    ''' <summary>The next window of type T that opens is handed to the action.</summary>
    Public Sub OnShown(Of T As Form)(ByVal action As Action(Of T))
        handlers.Add(New KeyValuePair(Of Type, Action(Of Form))(GetType(T), Sub(f) action(DirectCast(f, T))))
    End Sub

    ''' <summary>The next message box is answered with this result.</summary>
    Public Sub Answer(ByVal result As DialogResult)
        handlers.Add(New KeyValuePair(Of Type, Action(Of Form))(messageBoxType, Sub(f) f.DialogResult = result))
    End Sub

    ''' <summary>The next common dialog (file, page setup) is handed to the action.</summary>
    Public Sub OnDialog(ByVal action As Action(Of CommonDialog))
        handlers.Add(New KeyValuePair(Of Type, Action(Of Form))(dialogFormType, Sub(f) action(dialogFormType.GetField("owner", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f))))
    End Sub

    ''' <summary>A private control of a common dialog.</summary>
    Public Function DialogControl(Of T As Control)(ByVal dialog As CommonDialog, ByVal name As String) As T
        Return DirectCast(dialog.GetType().GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(dialog), T)
    End Function

    ''' <summary>The next file dialog is answered with this path.</summary>
    Public Sub SaveAs(ByVal path As String)
        OnDialog(Sub(d)
                     Dim flags As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Instance
                     CType(GetType(FileDialog).GetField("fileNameComboBox", flags).GetValue(d), ComboBox).Text = path
                     CType(GetType(FileDialog).GetField("openSaveButton", flags).GetValue(d), Button).PerformClick()
                 End Sub)
    End Sub

    ''' <summary>A map window made as readMap1 makes one, with value(column, row) in each cell.</summary>
    Public Function NewMap(ByVal dataType As Integer, ByVal value As Func(Of Integer, Integer, Decimal), Optional ByVal subValue As Decimal = 0) As TableForm
        Dim maindata(SPDCOLUM(dataType), 20) As Decimal
        Dim subdata(SPDCOLUM(dataType)) As Decimal
        For x As Integer = 0 To SPDCOLUM(dataType) - 1
            For y As Integer = 0 To 20
                maindata(x, y) = value(x, y)
            Next
            subdata(x) = subValue
        Next
        Main.tableForm_Create(maindata, subdata, dataType, DATATYPE_CONST(dataType), "test" & dataType & MAP_EXT(dataType), "", "", "", "2.0", DATAMODEL, "comment " & dataType)
        Return Children(Of TableForm)().Last()
    End Function

    ''' <summary>Runs map confirm from its menu and returns what Dialog6 shows.</summary>
    Public Function MapConfirmText() As String
        Dim shown As String = Nothing
        OnShown(Of Dialog6)(Sub(f)
                                shown = f.TextBox1.Text
                                f.Close()
                            End Sub)
        Main.MapConfirmToolStripMenuItem.PerformClick()
        Return shown
    End Function

    ' Message boxes are recorded and answered: as queued, else with OK, Cancel or No.
    ' Any other window left waiting is closed after a few seconds, so no test hangs on one.
    Private Sub Watch(ByVal sender As Object, ByVal e As EventArgs)
        For Each f As Form In Application.OpenForms.Cast(Of Form)().ToArray()
            If Not f.Visible Or f.IsDisposed Then Continue For
            Dim index As Integer = handlers.FindIndex(Function(h) h.Key Is f.GetType())
            If f.GetType() Is messageBoxType Then
                Messages.Add(CStr(messageBoxType.GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f)))
                If index < 0 Then
                    Dim buttons As MessageBoxButtons = messageBoxType.GetField("msgbox_buttons", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f)
                    f.DialogResult = If(buttons = MessageBoxButtons.OK Or buttons = MessageBoxButtons.OKCancel, DialogResult.OK, If(buttons = MessageBoxButtons.YesNo, DialogResult.No, DialogResult.Cancel))
                    Continue For
                End If
            End If
            If index >= 0 Then
                Dim handler As Action(Of Form) = handlers(index).Value
                handlers.RemoveAt(index)
                ' Run after this tick, so a box the handler opens is answered by a later tick.
                f.BeginInvoke(New Action(Sub() handler(f)))
            ElseIf f.Modal Then
                unanswered(f) = If(unanswered.ContainsKey(f), unanswered(f), 0) + 1
                If unanswered(f) > 100 Then f.DialogResult = DialogResult.Cancel
            End If
        Next
    End Sub

    ''' <summary>Lets the windows and the polling timers run for a while.</summary>
    Public Sub Pump(ByVal milliseconds As Integer)
        Dim until As Date = Date.Now.AddMilliseconds(milliseconds)
        While Date.Now < until
            Application.DoEvents()
            Thread.Sleep(10)
        End While
    End Sub

    ''' <summary>A fresh ECU stand-in with zeroed memory, and the program disconnected.</summary>
    Public Sub NewEcu(Optional ByVal password As String = "")
        If Main.ConnectToolStripMenuItem.Checked Then Main.Disconnect()
        If Ecu IsNot Nothing Then Ecu.Stop()
        Ecu = New TestEcu
        Ecu.Port = EcuPort
        Ecu.Password = password
        Ecu.Start()
        Main.password = ""
    End Sub

    ''' <summary>Connects through Form4 to the stand-in, as the Connect menu does.</summary>
    Public Sub Connect()
        OnShown(Of Form4)(Sub(f)
                              f.ConnectButton.PerformClick()
                              f.Close()
                          End Sub)
        Main.Connect()
    End Sub

    ''' <summary>The MDI children of type T, newest last.</summary>
    Public Function Children(Of T As Form)() As List(Of T)
        Return Main.MdiChildren.OfType(Of T)().ToList()
    End Function

    ''' <summary>Closes the MDI children of type T without the unsaved-changes question.</summary>
    Public Sub CloseAll(Of T As Form)()
        For Each f As Form In Main.MdiChildren.OfType(Of T)().ToArray()
            Answer(DialogResult.OK)
            f.Close()
        Next
        handlers.Clear()
    End Sub
End Module

''' <summary>The ECU stand-in, whose next reply that starts with a given letter can be changed.</summary>
Public Class TestEcu
    Inherits EcuStandIn.Ecu
    Private ReadOnly faults As New Dictionary(Of Char, Func(Of String, String))

    Public Sub Fault(ByVal letter As Char, ByVal change As Func(Of String, String))
        SyncLock faults
            faults(letter) = change
        End SyncLock
    End Sub

    Public Overrides Function Answer(ByVal command As String) As String
        Dim reply As String = MyBase.Answer(command)
        SyncLock faults
            If reply = "" OrElse Not faults.ContainsKey(reply(0)) Then Return reply
            Dim change As Func(Of String, String) = faults(reply(0))
            faults.Remove(reply(0))
            Return change(reply)
        End SyncLock
    End Function
End Class
