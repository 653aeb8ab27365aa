Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Puts the host stand-in's sample (database, header templates, Compta folder) in the program's
''' folder, which is the test host's under Mono, and removes it afterwards.
''' </summary>
Public Class SampleFixture
    Implements IDisposable

    Public Shared ReadOnly Folder As String = Application.StartupPath
    Private Shared ReadOnly Templates As String() = {"head_vms_CENTRE.tra", "head_vente_CENTRE.tra"}

    Public Sub New()
        Dim here = AppDomain.CurrentDomain.BaseDirectory
        File.Delete(Path.Combine(Folder, "Detail.sdf"))
        Syvoza.Host.CreateSample(here, Path.Combine(Folder, "Detail.sdf"))
        For Each t In Templates
            File.Copy(Path.Combine(here, t), Path.Combine(Folder, t), True)
        Next
        Directory.CreateDirectory(Path.Combine(Folder, "Compta"))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        File.Delete(Path.Combine(Folder, "Detail.sdf"))
        For Each t In Templates
            File.Delete(Path.Combine(Folder, t))
        Next
        Directory.Delete(Path.Combine(Folder, "Compta"), True)
    End Sub

    ''' <summary>
    ''' Runs run() and hands each form that opens meanwhile to answer(), which must close it; a
    ''' form still open after 10 s is closed. Returns the forms seen, in order.
    ''' </summary>
    Public Shared Function Drive(ByVal run As Action, ByVal answer As Action(Of Form)) As List(Of Form)
        Dim seen As New List(Of Form)
        Dim ticks = 0
        Using timer As New Timer With {.Interval = 100}
            AddHandler timer.Tick,
                Sub()
                    ticks += 1
                    For Each f In Application.OpenForms.Cast(Of Form).ToList()
                        If ticks > 100 Then
                            f.Close()
                        ElseIf Not seen.Contains(f) Then
                            seen.Add(f)
                            answer(f)
                        End If
                    Next
                End Sub
            timer.Start()
            run()
        End Using
        Return seen
    End Function

    ''' <summary>The controls of type T under a control, at any depth.</summary>
    Public Shared Function Find(Of T As Control)(ByVal parent As Control) As List(Of T)
        Dim found = parent.Controls.OfType(Of T).ToList()
        For Each c As Control In parent.Controls
            found.AddRange(Find(Of T)(c))
        Next
        Return found
    End Function
End Class
