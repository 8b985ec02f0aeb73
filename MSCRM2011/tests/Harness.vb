Imports System.Collections.Concurrent
Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The program as it runs: the CRM stand-in on 127.0.0.1, the chat client stand-in reading the
''' operator's lines fed here and printing the program's calls, recorded here, and frmCRM2011
''' started on its own window thread. Started once, logged in, for all the tests.
''' </summary>
Public Module Harness
    Public Const Login As String = "settings;crmuser;secret;http://127.0.0.1:58011;CORP|org1"
    Private ReadOnly Lines As New BlockingCollection(Of String)
    Private ReadOnly Output As New Recorder
    Private ReadOnly Started As New Lazy(Of frmCRM2011)(AddressOf Start)

    Private Class Reader
        Inherits IO.TextReader
        Public Overrides Function ReadLine() As String
            Return Lines.Take()
        End Function
    End Class

    Private Class Recorder
        Inherits IO.TextWriter
        Public ReadOnly Written As New List(Of String)
        Private ReadOnly Original As IO.TextWriter = Console.Out
        Public Overrides ReadOnly Property Encoding As Text.Encoding
            Get
                Return Original.Encoding
            End Get
        End Property
        Public Overrides Sub Write(Value As Char)
            Original.Write(Value)
        End Sub
        Public Overrides Sub WriteLine(Value As String)
            SyncLock Written
                Written.Add(Value)
            End SyncLock
            Original.WriteLine(Value)
        End Sub
    End Class

    Public ReadOnly Property Window As frmCRM2011
        Get
            Return Started.Value
        End Get
    End Property

    Private Function Start() As frmCRM2011
        IO.File.Delete(Application.LocalUserAppDataPath & "\WOMSDCRM.config")
        Dim Listener = CrmService.Program.Listen(58011)
        Call New Thread(Sub() CrmService.Program.Serve(Listener, "crmuser", "secret")) With {.IsBackground = True}.Start()
        Console.SetIn(New Reader)
        Console.SetOut(Output)
        Dim Form As frmCRM2011 = Nothing
        Dim Loaded As New ManualResetEvent(False)
        Dim UI As New Thread(Sub()
                                 Form = Global.MSCRM2011.My.MyProject.Forms.frmCRM2011
                                 AddHandler Form.Load, Sub() Loaded.Set()
                                 Application.Run(Form)
                             End Sub) With {.IsBackground = True}
        UI.SetApartmentState(ApartmentState.STA)
        UI.Start()
        Loaded.WaitOne()
        WaitFor("NotifyPluginLoggedIn MSCRM2011", Feed(Login))
        Return Form
    End Function

    ''' <summary>Feeds one operator's line to the chat client; returns the mark to wait from.</summary>
    Public Function Send(ByVal Line As String) As Integer
        Dim Running As frmCRM2011 = Window
        Return Feed(Line)
    End Function

    Private Function Feed(ByVal Line As String) As Integer
        Dim Mark As Integer = Printed.Count
        Lines.Add(Line)
        Return Mark
    End Function

    ''' <summary>The lines printed since the start.</summary>
    Public Function Printed() As List(Of String)
        SyncLock Output.Written
            Return New List(Of String)(Output.Written)
        End SyncLock
    End Function

    ''' <summary>The first line printed from Mark on that holds Text; fails after ten seconds.</summary>
    Public Function WaitFor(ByVal Text As String, ByVal Mark As Integer) As String
        Dim Found As String = Nothing
        WaitUntil(Function()
                      Found = Printed.Skip(Mark).FirstOrDefault(Function(Line) Line.Contains(Text))
                      Return Found IsNot Nothing
                  End Function, "Not printed: " & Text)
        Return Found
    End Function

    Public Sub WaitUntil(ByVal Condition As Func(Of Boolean), ByVal Failure As String)
        Dim Deadline = Date.Now.AddSeconds(10)
        Do Until Condition()
            If Date.Now > Deadline Then Throw New Xunit.Sdk.XunitException(Failure)
            Thread.Sleep(20)
        Loop
    End Sub

    ''' <summary>Runs on the window's thread, as a click does; returns the mark to wait from.</summary>
    Public Function OnWindow(ByVal Action As Action) As Integer
        Dim Form As frmCRM2011 = Window
        Dim Mark As Integer = Printed.Count
        Form.Invoke(Action)
        Return Mark
    End Function
End Module
