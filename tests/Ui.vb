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
End Module
