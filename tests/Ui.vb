Imports System.Reflection
Imports System.Threading

''' <summary>
''' Runs the program's main window on one thread with a message loop, created as My.Application
''' creates it (the MKVInfo default instance), and answers the message boxes and dialogs that a
''' job opens, as a user would.
''' </summary>
Public Module Ui
    Friend Main As MKVDisplay.MKVInfo
    ''' <summary>
    ''' The button the next message boxes are closed with.
    ''' </summary>
    Public Answer As DialogResult = DialogResult.OK
    ''' <summary>
    ''' Fills in and closes the next dialog other than a message box.
    ''' </summary>
    Public OnDialog As Action(Of Form)
    Public ReadOnly Messages As New List(Of String)
    Private uiThread As Thread
    ''' <summary>
    ''' The folder of the tests and of the program's build output beside them.
    ''' </summary>
    Public ReadOnly Folder As String = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location)
    Friend ReadOnly handled As New HashSet(Of Form)
    ''' <summary>
    ''' What a dialog's handler threw; Run throws it once the job is done.
    ''' </summary>
    Private failure As Exception

    ''' <summary>
    ''' Runs action on the program's thread, starting the program on first use.
    ''' </summary>
    Public Sub Run(action As Action)
        SyncLock handled
            If uiThread Is Nothing Then Start()
        End SyncLock
        Try
            Main.Invoke(action)
            If failure IsNot Nothing Then Throw failure
        Finally
            failure = Nothing
            ' The dialogs the job closed are let go, as the program lets them go.
            Main.Invoke(Sub() handled.RemoveWhere(Function(d) Not d.Visible))
        End Try
    End Sub

    Private Sub Start()
        Dim ready As New ManualResetEvent(False)
        uiThread = New Thread(
            Sub()
                Try
                    Main = Global.MKVDisplay.My.MyProject.Forms.MKVInfo
                    Dim t As New System.Windows.Forms.Timer With {.Interval = 50}
                    AddHandler t.Tick, AddressOf AnswerDialogs
                    t.Start()
                    Main.Show()
                Finally
                    ready.Set()
                End Try
                Application.Run()
            End Sub)
        uiThread.SetApartmentState(ApartmentState.STA)
        uiThread.IsBackground = True
        uiThread.Start()
        ready.WaitOne()
    End Sub

    Private Sub AnswerDialogs(sender As Object, e As EventArgs)
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
            If f Is Main OrElse Not f.Visible OrElse handled.Contains(f) Then Continue For
            handled.Add(f)
            If f.GetType().Name = "MessageBoxForm" Then
                Messages.Add(CStr(f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f)))
                ' Answered by a click on its button, as a user answers it.
                f.Controls.OfType(Of Button)().First(Function(b) b.Text.Replace("&", "") = Answer.ToString()).PerformClick()
            ElseIf OnDialog IsNot Nothing Then
                Dim handler = OnDialog
                OnDialog = Nothing
                ' Run outside the timer's tick, so that a message box the dialog opens is answered.
                Later(f, Sub() handler(f))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Runs action later on form's loop. What it throws closes the form, so that the job goes on,
    ''' and Run throws it.
    ''' </summary>
    Public Sub Later(form As Form, action As Action)
        form.BeginInvoke(
            Sub()
                Try
                    action()
                Catch ex As Exception
                    failure = ex
                    form.Close()
                End Try
            End Sub)
    End Sub

    ''' <summary>
    ''' Calls one of the main form's own (private) methods, such as a menu handler.
    ''' </summary>
    Public Function [Call](name As String, ParamArray args() As Object) As Object
        Dim m = GetType(MKVDisplay.MKVInfo).GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance)
        Try
            Return m.Invoke(Main, args)
        Catch ex As TargetInvocationException
            Throw ex.InnerException
        End Try
    End Function

    Public Sub Click(menuHandler As String)
        [Call](menuHandler, Nothing, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Opens a copy of a test file through the form's ReadFile, as File > Open does. grow may write
    ''' past the copy's end before it is opened.
    ''' </summary>
    Public Function OpenCopy(name As String, Optional patch As Action(Of Byte()) = Nothing, Optional grow As Action(Of FileStream) = Nothing) As String
        Dim bytes = File.ReadAllBytes(Path.Combine(Folder, "data", name))
        If patch IsNot Nothing Then patch(bytes)
        Dim fn = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".mkv")
        File.WriteAllBytes(fn, bytes)
        If grow IsNot Nothing Then
            Using fs As New FileStream(fn, FileMode.Open)
                grow(fs)
            End Using
        End If
        MKVDisplay.Global.fileName = fn
        [Call]("ReadFile", fn)
        MKVDisplay.Global.cancel = False
        [Call]("OpenFileHex", False)
        [Call]("EnableMenuItems", True)
        Return fn
    End Function

    ''' <summary>
    ''' Every node's text in tree order.
    ''' </summary>
    Public Function Texts(Optional nodes As TreeNodeCollection = Nothing) As List(Of String)
        Dim result As New List(Of String)
        For Each tn As TreeNode In If(nodes, Main.tvItems.Nodes)
            result.Add(tn.Text)
            result.AddRange(Texts(tn.Nodes))
        Next
        Return result
    End Function

    ''' <summary>
    ''' The first node in tree order whose element name is name.
    ''' </summary>
    Public Function Node(name As String, Optional nodes As TreeNodeCollection = Nothing) As TreeNode
        For Each tn As TreeNode In If(nodes, Main.tvItems.Nodes)
            If tn.Text.StartsWith(name & " @") Then Return tn
            Dim found = Node(name, tn.Nodes)
            If found IsNot Nothing Then Return found
        Next
        Return Nothing
    End Function

    Public Function Selected() As String
        Return If(Main.tvItems.SelectedNode Is Nothing, "", Main.tvItems.SelectedNode.Text)
    End Function

End Module
