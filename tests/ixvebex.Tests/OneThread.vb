Imports System.Collections.Concurrent
Imports System.Reflection
Imports System.Threading
Imports Xunit.Abstractions
Imports Xunit.Sdk

<Assembly: Xunit.TestFramework("ixvebex.Tests.OneThread", "ixvebex.Tests")>

''' <summary>
''' Runs every test on one STA thread. Mono's WinForms keeps a message queue per thread, My.Forms
''' keeps default instances per thread, and WindowsFormsSynchronizationContext posts every
''' completion to the thread that first used it: tests run on changing pool threads left each
''' other's forms, timers and worker completions on queues nobody pumped.
''' </summary>
Public Class OneThread
    Inherits XunitTestFramework

    Public Sub New(sink As IMessageSink)
        MyBase.New(sink)
    End Sub

    Protected Overrides Function CreateExecutor(name As AssemblyName) As ITestFrameworkExecutor
        Return New Executor(name, SourceInformationProvider, DiagnosticMessageSink)
    End Function

    Private Class Executor
        Inherits XunitTestFrameworkExecutor

        Public Sub New(name As AssemblyName, info As ISourceInformationProvider, sink As IMessageSink)
            MyBase.New(name, info, sink)
        End Sub

        Protected Overrides Sub RunTestCases(cases As IEnumerable(Of IXunitTestCase), sink As IMessageSink, opts As ITestFrameworkExecutionOptions)
            Dim t As New Thread(Sub()
                                    Try
                                        ' WinForms posts its completions to this thread from now on.
                                        Dim x = WindowsFormsSynchronizationContext.AutoInstall
                                        Dim ctx As New Queue
                                        SynchronizationContext.SetSynchronizationContext(ctx)
                                        Dim r As New Runner(TestAssembly, cases, DiagnosticMessageSink, sink, opts)
                                        r.RunAsync().ContinueWith(Sub() ctx.work.CompleteAdding())
                                        For Each w In ctx.work.GetConsumingEnumerable
                                            w()
                                        Next
                                        r.Dispose()
                                    Catch ex As ThreadAbortException
                                        ' The run has ended and xunit unloads the test domain, which aborts this
                                        ' thread while it is still finishing: let it end (Environment.Exit here
                                        ' waits on the unload, which waits on this thread).
                                    Catch ex As Exception
                                        ' The test host ends a thread's uncaught exception silently and would wait
                                        ' for this thread's results forever: end the run with the cause instead
                                        ' (e.g. no X display).
                                        Console.Error.WriteLine(ex)
                                        Environment.Exit(1)
                                    End Try
                                End Sub)
            t.SetApartmentState(ApartmentState.STA)
            t.Start()
        End Sub
    End Class

    ''' <summary>The xunit runner, kept on this thread (no context of its own).</summary>
    Private Class Runner
        Inherits XunitTestAssemblyRunner

        Public Sub New(a As ITestAssembly, cases As IEnumerable(Of IXunitTestCase), diag As IMessageSink, sink As IMessageSink, opts As ITestFrameworkExecutionOptions)
            MyBase.New(a, cases, diag, sink, opts)
        End Sub

        Protected Overrides Sub SetupSyncContext(maxParallelThreads As Integer)
        End Sub
    End Class

    ''' <summary>The xunit work posted to the test thread, run there in turn.</summary>
    Private Class Queue
        Inherits SynchronizationContext
        Public ReadOnly work As New BlockingCollection(Of Action)

        Public Overrides Sub Post(d As SendOrPostCallback, state As Object)
            work.Add(Sub() d(state))
        End Sub

        Public Overrides Sub Send(d As SendOrPostCallback, state As Object)
            If Thread.CurrentThread.GetApartmentState = ApartmentState.STA Then d(state) : Return
            Dim done As New ManualResetEventSlim
            work.Add(Sub()
                         d(state)
                         done.Set()
                     End Sub)
            done.Wait()
        End Sub

        Public Overrides Function CreateCopy() As SynchronizationContext
            Return Me
        End Function
    End Class
End Class
