' Test helper: runs a job as the program joins it and answers the message boxes it shows,
' from a WinForms timer that looks through Application.OpenForms.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Friend Module Ui
    ' Every message box shown, as "caption|text", and the answers to give, in order (OK when empty).
    Public Shown As New List(Of String)
    Public Answers As New Queue(Of MsgBoxResult)
    ' The paths to give the file dialogs that a job opens, in order.
    Public DialogFiles As New Queue(Of String)
    ' The answers to type into the input boxes that a job shows, in order ("" as Cancel gives).
    Public Inputs As New Queue(Of String)
    Private WithEvents Clock As Timer

    ' Fresh start: the module as the program starts it, a work folder as DirOpen, no messages.
    Public Function Begin() As String
        ' ElMa3DCom as a new run of the program has it: every field cleared, then its initial values.
        For Each fi In GetType(ElMa3DCom).GetFields(Reflection.BindingFlags.Static Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic)
            If Not fi.IsLiteral Then fi.SetValue(Nothing, If(fi.FieldType.IsValueType, Activator.CreateInstance(fi.FieldType), Nothing))
        Next
        GetType(ElMa3DCom).TypeInitializer.Invoke(Nothing, Nothing)
        Dim d As String = Path.Combine(Path.GetTempPath(), "em3d-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(d)
        DirOpen = d : Fm = "" : Fy = ""
        For i As Integer = 0 To 6 : UFileA(i) = "" : Next
        For i As Integer = 1 To 3 : Koption(i) = 1 : Next
        Shown.Clear() : Answers.Clear() : DialogFiles.Clear() : Inputs.Clear()
        If Clock Is Nothing Then
            Clock = New Timer() With {.Interval = 50}
        End If
        Clock.Start()
        Return d
    End Function

    ' A data file of tests/data copied into the work folder.
    Public Function Data(ByVal name As String, ByVal dir As String) As String
        Dim f As String = Path.Combine(dir, name)
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data", name), f, True)
        Return f
    End Function

    ' Loads a model the way the program does.
    Public Sub Load(ByVal f As String)
        DfileInputU(f)
        Fm = f
    End Sub

    ' Lets the message loop run until the condition holds or the time is up.
    Public Sub WaitFor(ByVal done As Func(Of Boolean), Optional ByVal seconds As Integer = 60)
        Dim t As Date = Now.AddSeconds(seconds)
        Do Until done() OrElse Now > t
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
    End Sub

    Public Function Said(ByVal part As String) As Boolean
        Return Shown.Any(Function(m) m.Contains(part))
    End Function

    Public Function OpenForm(Of T As Form)() As T
        Return Application.OpenForms.OfType(Of T)().LastOrDefault()
    End Function

    Public Sub CloseAll()
        For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
            f.Dispose()
        Next
    End Sub

    Private Sub Clock_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Clock.Tick
        For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
            If f.GetType().Name = "DialogForm" AndAlso DialogFiles.Count > 0 Then
                f.Controls.OfType(Of ComboBox)().First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown AndAlso c.GetType() Is GetType(ComboBox)).Text = DialogFiles.Dequeue()
                ' Clicked after this tick: the dialog may ask a question that the next tick answers.
                f.BeginInvoke(New MethodInvoker(AddressOf CType(f.AcceptButton, Button).PerformClick))
            End If
            If f.GetType() Is GetType(Form) AndAlso Inputs.Count > 0 Then
                f.Controls.OfType(Of TextBox)().First().Text = Inputs.Dequeue()
                CType(f.AcceptButton, Button).PerformClick()
            End If
            If f.GetType().Name <> "MessageBoxForm" Then Continue For
            Dim text As String = ""
            For Each fi In f.GetType().GetFields(Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
                If fi.FieldType Is GetType(String) AndAlso fi.GetValue(f) IsNot Nothing AndAlso fi.GetValue(f) <> f.Text Then text &= fi.GetValue(f)
            Next
            Shown.Add(f.Text & "|" & text)
            f.DialogResult = If(Answers.Count > 0, CType(Answers.Dequeue(), DialogResult), DialogResult.OK)
        Next
    End Sub
End Module

Friend Module Viewer
    ' Raises the form's Activated event, as returning to it from another window does.
    Public Sub Activate(ByVal f As Form)
        Raise(f, "OnActivated", EventArgs.Empty)
    End Sub

    ' Calls a control's protected On... method, as the window system does for a mouse or key event.
    Public Sub Raise(ByVal c As Control, ByVal name As String, ByVal e As EventArgs)
        c.GetType().GetMethod(name, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic, Nothing, {e.GetType()}, Nothing).Invoke(c, {e})
    End Sub

    Public Sub Mouse(ByVal c As Control, ByVal name As String, ByVal b As MouseButtons, ByVal x As Integer, ByVal y As Integer)
        Raise(c, name, New MouseEventArgs(b, 1, x, y, 0))
    End Sub
End Module
