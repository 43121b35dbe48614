' Test helper: runs a job on an STA thread and answers the dialogs it opens, as a user would.
Public Module Ui

    ''' <summary>
    ''' Runs vJob on an STA thread; every 200 ms vAnswer is called on that thread with each open
    ''' form until vJob returns. Fails the test after 60 s.
    ''' </summary>
    Public Sub RunSta(ByVal vJob As Action, ByVal vAnswer As Action(Of Form))
        Dim oErro As Exception = Nothing
        Dim t As New Threading.Thread(
            Sub()
                Dim tm As New Timer With {.Interval = 200}
                AddHandler tm.Tick, Sub()
                                        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                                            vAnswer(f)
                                        Next
                                    End Sub
                tm.Start()
                Try
                    vJob()
                Catch ex As Exception
                    oErro = ex
                End Try
                tm.Stop()
            End Sub)
        t.SetApartmentState(Threading.ApartmentState.STA)
        t.Start()
        Assert.True(t.Join(60000), "the job did not end")
        If oErro IsNot Nothing Then Throw New Exception("job failed", oErro)
    End Sub
End Module
