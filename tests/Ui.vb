Imports System.Reflection
Imports System.Threading

''' <summary>
''' Runs the program's main window on one UI thread, as the program does, and runs test code on
''' that thread.
''' </summary>
Public Module Ui
    Private mainForm_ As MainForm
    Private ReadOnly ready As New ManualResetEvent(False)

    Friend ReadOnly Property Main As MainForm
        Get
            SyncLock ready
                If mainForm_ Is Nothing Then
                    Environment.CurrentDirectory = Path.GetDirectoryName(GetType(Ui).Assembly.Location)
                    Dim t As New Thread(Sub()
                                            mainForm_ = Global.MiroTo.My.MyProject.Forms.MainForm
                                            AddHandler mainForm_.Shown, Sub() ready.Set()
                                            Application.Run(mainForm_)
                                        End Sub)
                    t.IsBackground = True
                    t.SetApartmentState(ApartmentState.STA)
                    t.Start()
                    ready.WaitOne(60000)
                End If
            End SyncLock
            Return mainForm_
        End Get
    End Property

    ''' <summary>Runs a on the UI thread and passes its exception on.</summary>
    Friend Sub Run(ByVal a As Action)
        Dim err As Exception = Nothing
        Main.Invoke(Sub()
                        Try
                            a()
                        Catch ex As Exception
                            err = ex
                        End Try
                    End Sub)
        If err IsNot Nothing Then Throw New Exception(err.Message, err)
    End Sub

    ''' <summary>Closes an icon window without its save prompt, as the code does before its own second Close.</summary>
    Friend Sub CloseIcon(ByVal f As IconForm)
        Main.boEnd = True
        f.Text = ""
        f.boChanged = False
        f.Close()
    End Sub

    Friend Sub CloseAll()
        For Each f As IconForm In Main.MdiChildren
            CloseIcon(f)
        Next
    End Sub

    ''' <summary>Answers the next modal dialog of type T from a timer of the UI thread.</summary>
    Friend Sub Answer(Of T As Form)(ByVal act As Action(Of T))
        Dim tm As New System.Windows.Forms.Timer With {.Interval = 50}
        AddHandler tm.Tick, Sub()
                                Dim d As T = Application.OpenForms.OfType(Of T)().FirstOrDefault()
                                If d Is Nothing OrElse Not d.Visible Then Exit Sub
                                tm.Stop()
                                tm.Dispose()
                                act(d)
                            End Sub
        tm.Start()
    End Sub

    ''' <summary>Raises an event as the control or item itself does (OnClick, OnMouseDown, OnScroll ...).</summary>
    Friend Sub Raise(ByVal target As Object, ByVal name As String, ByVal e As EventArgs)
        target.GetType().GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(target, {e})
    End Sub
End Module
