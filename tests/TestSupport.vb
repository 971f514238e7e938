Imports System.Reflection
Imports System.Text.RegularExpressions
Imports SQLCodeHistoryTool

''' <summary>
''' A SQL Server stand-in of its own for each test, and access to the program's forms as a user
''' reaches them: their controls, handlers and the message boxes they show.
''' </summary>
Public Class TestServer
    Public ReadOnly Port As Integer = New SqlServer.TdsServer().Start(0)

    Public Function ConnectionString(Optional database As String = "master") As String
        Return "Data Source=127.0.0.1," & Port & ";Initial Catalog=" & database & ";User ID=sa;Password=secret"
    End Function

    ''' <summary>Runs a script split on GO lines, as the SSMS stand-in does.</summary>
    Public Sub Run(script As String, Optional database As String = "master")
        Using cn As New SqlConnection(ConnectionString(database))
            cn.Open()
            For Each batch In Regex.Split(script, "^\s*GO\s*$", RegexOptions.Multiline Or RegexOptions.IgnoreCase).Where(Function(b) b.Trim() <> "")
                Using cmd As New SqlCommand(batch, cn)
                    cmd.ExecuteNonQuery()
                End Using
            Next
        End Using
    End Sub

    Public Function Scalar(sql As String, Optional database As String = "master") As Object
        Using cn As New SqlConnection(ConnectionString(database)), cmd As New SqlCommand(sql, cn)
            cn.Open()
            Return cmd.ExecuteScalar()
        End Using
    End Function
End Class

Public Module UI
    ''' <summary>The program's settings (My.Settings), late bound.</summary>
    Public ReadOnly Property AppSettings As Object
        Get
            Return GetType(DDLHistoryTool).Assembly.GetType("SQLCodeHistoryTool.My.MySettings").GetProperty("Default").GetValue(Nothing)
        End Get
    End Property

    Private Function FindField(t As Type, name As String) As FieldInfo
        While t IsNot Nothing
            Dim f = t.GetField(name, BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Instance Or BindingFlags.Static Or BindingFlags.DeclaredOnly)
            If f IsNot Nothing Then Return f
            t = t.BaseType
        End While
        Return Nothing
    End Function

    ''' <summary>A control or field of a form, by its name in the designer.</summary>
    Public Function Field(Of T)(owner As Object, name As String) As T
        Dim f = FindField(owner.GetType(), "_" & name)
        If f Is Nothing Then f = FindField(owner.GetType(), name)
        Return CType(f.GetValue(owner), T)
    End Function

    Public Sub SetField(owner As Object, name As String, value As Object)
        FindField(owner.GetType(), name).SetValue(owner, value)
    End Sub

    ''' <summary>Calls a handler or method of the form as the program does.</summary>
    Public Function [Call](owner As Object, name As String, ParamArray args As Object()) As Object
        Dim t = owner.GetType()
        While t IsNot Nothing
            For Each m In t.GetMethods(BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Instance Or BindingFlags.DeclaredOnly)
                If m.Name = name AndAlso m.GetParameters().Length = args.Length Then
                    Try
                        Return m.Invoke(owner, args)
                    Catch ex As TargetInvocationException
                        Throw ex.InnerException
                    End Try
                End If
            Next
            t = t.BaseType
        End While
        Throw New MissingMethodException(owner.GetType().Name, name)
    End Function

    Public Sub Click(owner As Object, handler As String)
        [Call](owner, handler, owner, EventArgs.Empty)
    End Sub

    ''' <summary>Lets the form's events, timers and background workers' completions run.</summary>
    Public Sub Pump(Optional until As Func(Of Boolean) = Nothing, Optional seconds As Double = 10)
        StartWatchdog()
        Dim deadline = DateTime.Now.AddSeconds(seconds)
        Do
            Application.DoEvents()
            If until IsNot Nothing AndAlso until() Then Return
            Threading.Thread.Sleep(20)
        Loop While DateTime.Now < deadline AndAlso until IsNot Nothing
        If until IsNot Nothing Then Throw New TimeoutException("The form did not get there in time.")
    End Sub

    ''' <summary>
    ''' Runs an action that may show message boxes or dialogs, answers each with the given result
    ''' and returns their texts in order.
    ''' </summary>
    ''' <summary>Message boxes no test answered: closed, and written to the test output.</summary>
    Public ReadOnly Unanswered As New List(Of String)
    Private answeringNow As Boolean
    Private watchdog As Timer

    ''' <summary>Starts, once, the timer that closes message boxes no test answers.</summary>
    Private Sub StartWatchdog()
        If watchdog IsNot Nothing Then Return
        Dim t As New Timer With {.Interval = 500}
        AddHandler t.Tick,
            Sub()
                If answeringNow Then Return
                For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
                    Dim text = FindField(f.GetType(), "msgbox_text")
                    If f.Modal AndAlso text IsNot Nothing Then
                        Unanswered.Add(CStr(text.GetValue(f)))
                        Console.WriteLine("Unanswered message box: " & CStr(text.GetValue(f)))
                        f.DialogResult = DialogResult.Cancel
                    End If
                Next
            End Sub
        t.Start()
        watchdog = t
    End Sub

    Public Function Answering(action As Action, Optional answer As DialogResult = DialogResult.OK, Optional onDialog As Action(Of Form) = Nothing) As List(Of String)
        StartWatchdog()
        Dim seen As New List(Of String)
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick,
            Sub()
                For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
                    If f.Modal Then
                        Dim text = FindField(f.GetType(), "msgbox_text")
                        seen.Add(If(text IsNot Nothing, CStr(text.GetValue(f)), If(TypeOf f Is CodeViewer, CType(f, CodeViewer).Code, f.Text)))
                        If text Is Nothing AndAlso onDialog IsNot Nothing Then
                            onDialog(f)
                        Else
                            f.DialogResult = answer
                        End If
                    End If
                Next
            End Sub
        timer.Start()
        answeringNow = True
        Try
            action()
        Finally
            answeringNow = False
            timer.Stop()
        End Try
        Return seen
    End Function

    ''' <summary>The nodes below a node, depth first.</summary>
    Public Function Descendants(node As TreeNode) As IEnumerable(Of SQLTreeNode)
        Return node.Nodes.Cast(Of SQLTreeNode)().SelectMany(Function(n) {n}.Concat(Descendants(n)))
    End Function

    ''' <summary>Expands the path of node texts from a root and returns the last node.</summary>
    Public Function Expand(tree As SQLTree, ParamArray path As String()) As SQLTreeNode
        Dim nodes As TreeNodeCollection = Field(Of TreeView)(tree, "TreeView1").Nodes
        Dim node As SQLTreeNode = Nothing
        For Each label In path
            node = nodes.Cast(Of SQLTreeNode)().First(Function(n) n.Text = label)
            node.Expand()
            nodes = node.Nodes
        Next
        Return node
    End Function

    Public Sub SelectNode(tree As SQLTree, node As SQLTreeNode)
        Field(Of TreeView)(tree, "TreeView1").SelectedNode = node
        Pump()
    End Sub
End Module
