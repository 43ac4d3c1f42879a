' Bundles two maintenance jobs on one MDB data source into a single job: first saving and
' compacting the database, then repairing duplicate documents. Cancel, property values and the
' protocol log are passed on to the child jobs. Their progress events are rewritten into one
' running total over the summed progress range and raised again as this job's Progress event.
' Execute runs the children in constructor order and stops at the first one that fails.
Imports galvolin.bu.dms.Data.DataSources
Imports SELVOLIO.Central.EWF.Protocol

Namespace Data.Maintainance.MDB

    <JobNameAttribute(RepairDBAndPrimaryKeys._Name)>
    Friend Class RepairDBAndPrimaryKeys
        Implements IMaintainanceJob
        Implements IProgressEx
        Implements ISupportsEWFProtocolLog

        Friend Const _Name As String = "RepairDBAndPrimaryKeys"

        Private _dataSource As DMSDocumentSource_MDB
        ''' <summary>
        ''' Child jobs in execution order; every forwarding member loops over this array or queries
        ''' it.
        ''' </summary>
        Private _jobs As IMaintainanceJob()

        Public Event Progress As ProgressEventHandler Implements IProgressEx.Progress


        WriteOnly Property EWFProtocol As EWFProtocol Implements ISupportsEWFProtocolLog.EWFProtocol
            Set(value As EWFProtocol)
                For Each job In _jobs
                    If TypeOf job Is ISupportsEWFProtocolLog Then
                        TryCast(job, ISupportsEWFProtocolLog).EWFProtocol = value
                    End If
                Next
            End Set
        End Property

        Sub New(dataSource As DMSDocumentSource_MDB)
            _dataSource = dataSource
            _jobs = {
                New SaveAndCompactDatabase(dataSource),
                New RepairDuplicateDocs(dataSource)
            }

            ' The total range is the sum of each child's own ProgressCount. Children without
            ' IProgressEx count as 100, which matches the percentage the handler adds for them.
            ProgressCount = _jobs.Sum(Function(item)
                                          If TypeOf item Is IProgressEx Then
                                              Return TryCast(item, IProgressEx).ProgressCount
                                          End If
                                          Return 100
                                      End Function)

        End Sub

        ReadOnly Property CanExecute As Boolean Implements IMaintainanceJob.CanExecute
            Get
                Return _jobs.All(Function(item) item.CanExecute)
            End Get
        End Property

        ReadOnly Property Name As String Implements IMaintainanceJob.Name
            Get
                Return _Name
            End Get
        End Property

        ReadOnly Property DisplayName As String Implements IMaintainanceJob.DisplayName
            Get
                Return "Datenbankstruktur korrigieren"
            End Get
        End Property

        ReadOnly Property WhyCannotExecute As String Implements IMaintainanceJob.WhyCannotExecute
            Get
                ' Only the first non-empty child reason is returned. Enumerable.First throws if no
                ' child gives a reason, so this relies on some child reporting one.
                Return String.Join(vbNewLine, {_jobs.First(Function(job)
                                                               Return Not String.IsNullOrEmpty(job.WhyCannotExecute)
                                                           End Function).WhyCannotExecute})
            End Get
        End Property

        Property Cancel As Boolean Implements IMaintainanceJob.Cancel
            Get
                ' Read from the first child only; the setter writes to all children, so they agree
                ' when cancellation goes through this class.
                Return _jobs.First().Cancel
            End Get
            Set(value As Boolean)
                For Each c In _jobs
                    c.Cancel = value
                Next
            End Set
        End Property

        Private Property ProgressCount As Integer Implements IProgressEx.ProgressCount

        Public Sub SetProperty(propertyName As String, value As Object) Implements IMaintainanceJob.SetProperty

            For Each c In _jobs
                c.SetProperty(propertyName, value)
            Next

        End Sub

        Public Function GetProperty(propertyName As String) As Object Implements IMaintainanceJob.GetProperty

            ' The first child that returns a non-null value wins, and its GetProperty is called a
            ' second time to return that value.
            Dim c = _jobs.FirstOrDefault(Function(job) job.GetProperty(propertyName) IsNot Nothing)
            Return If(c Is Nothing, Nothing, c.GetProperty(propertyName))

        End Function


        Public Function Execute() As Boolean Implements IMaintainanceJob.Execute

            Dim args As New ProgressEventArgs With {.ProgressMax = ProgressCount}
            Dim currentProgress As Integer = 0

            Dim handler As ProgressEventHandler =
                Sub(sender As Object, args2 As ProgressEventArgs)
                    If Not TypeOf (sender) Is IProgressEx Then
                        ' Senders without IProgressEx report against their own maximum, and each
                        ' event adds its percentage to the total; for example, 30 of 60 adds 50.
                        args.ProgressCurrent += CInt(args2.ProgressCurrent / args2.ProgressMax * 100)
                    Else
                        ' IProgressEx senders report within their own ProgressCount, so the value
                        ' is offset by the total reached before this child started; for example,
                        ' base 40 plus 15 gives 55.
                        args.ProgressCurrent = currentProgress + args2.ProgressCurrent
                    End If

                    args.InfoText = args2.InfoText

                    RaiseEvent Progress(Me, args)

                    ' A listener that sets Cancel on the shared args cancels every child.
                    Me.Cancel = args.Cancel
                End Sub

            For Each job In _jobs

                ' Takes the base offset used by the IProgressEx branch before the child starts.
                currentProgress = args.ProgressCurrent
                Dim p = TryCast(job, IProgress)
                If p IsNot Nothing Then AddHandler p.Progress, handler

                Try
                    ' Once cancelled, the remaining children are skipped but True is still
                    ' returned. A failing child makes this return False at once, and later
                    ' children never run.
                    If Not Cancel AndAlso Not job.Execute Then Return False

                Finally
                    ' Detaching in Finally removes the handler even when Execute throws or returns
                    ' early.
                    If p IsNot Nothing Then RemoveHandler p.Progress, handler
                End Try
            Next
            Return True
        End Function
    End Class

End Namespace
