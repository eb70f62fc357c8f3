Imports System.Collections.Generic
Imports System.Reflection

''' <summary>
''' Starts the quick-entry form as the program does: its default instance, which DetailsForm
''' reads, shown so that Load runs. Each start gets its own Pocket Outlook store folder.
''' </summary>
Module Host
    Public Const All As BindingFlags = BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Instance Or BindingFlags.Static
    Public ReadOnly ProgramDir As String = Path.GetDirectoryName(GetType(DaldeTro.MainForm).Assembly.Location)
    Public Store As String

    Private Function Forms() As Object
        Return GetType(DaldeTro.MainForm).Assembly.GetType("My.MyProject").GetProperty("Forms", All).GetValue(Nothing)
    End Function

    Function Start() As DaldeTro.MainForm
        Store = Path.Combine(Path.GetTempPath(), "quickentry-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Store)
        Environment.SetEnvironmentVariable("POCKETOUTLOOK_STORE", Store)
        Dim prop As PropertyInfo = Forms().GetType().GetProperty("MainForm", All)
        prop.SetValue(Forms(), Nothing)
        Dim form As DaldeTro.MainForm = CType(prop.GetValue(Forms()), DaldeTro.MainForm)
        form.Show()
        Return form
    End Function

    Function Ctl(Of T)(owner As Object, name As String) As T
        Return CType(owner.GetType().GetProperty(name, All).GetValue(owner), T)
    End Function

    Sub Mouse(owner As Object, name As String, handler As String)
        GetType(Control).GetMethod(handler, All).Invoke(Ctl(Of Control)(owner, name), New Object() {New MouseEventArgs(MouseButtons.Left, 1, 1, 1, 0)})
    End Sub

    Sub Tap(owner As Object, name As String)
        Mouse(owner, name, "OnMouseDown")
        Mouse(owner, name, "OnMouseUp")
    End Sub

    Sub Menu(owner As Object, name As String)
        Ctl(Of MenuItem)(owner, name).PerformClick()
    End Sub

    Function Lines(file As String) As String()
        Dim filePath As String = Path.Combine(Store, file)
        If Not System.IO.File.Exists(filePath) Then Return New String() {}
        Return System.IO.File.ReadAllLines(filePath)
    End Function

    ''' <summary>Runs act on every open form from a timer, so it acts inside a modal dialog.</summary>
    Private Function EachTick(act As Action(Of Timer, Form)) As Timer
        Dim timer As New Timer()
        timer.Interval = 100
        AddHandler timer.Tick, Sub()
                                   For Each f As Form In Application.OpenForms.Cast(Of Form)().ToArray()
                                       act(timer, f)
                                   Next
                               End Sub
        timer.Start()
        Return timer
    End Function

    ''' <summary>Runs action once on the first visible form of type T.</summary>
    Function WhenOpen(Of T As Form)(action As Action(Of T)) As Timer
        Return EachTick(Sub(timer, f)
                            If TypeOf f Is T AndAlso f.Visible AndAlso timer.Enabled Then
                                timer.Stop()
                                action(CType(f, T))
                            End If
                        End Sub)
    End Function

    ''' <summary>Closes message boxes as they open and records their texts.</summary>
    Function CloseBoxes(texts As List(Of String)) As Timer
        Return EachTick(Sub(timer, f)
                            If f.GetType().Name.Contains("MessageBox") Then
                                texts.Add(CStr(f.GetType().GetField("msgbox_text", All).GetValue(f)))
                                f.Close()
                            End If
                        End Sub)
    End Function
End Module
