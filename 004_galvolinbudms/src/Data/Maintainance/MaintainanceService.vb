' Registers and runs maintenance jobs. The type initializer fills a shared dictionary keyed by job
' Name, which ExecuteAll and Execute use. Both run a job only when its CanExecute is true, and
' they discard the job's result. InitJobs instead builds a fresh dictionary from a list of job
' types, constructs each with the given data source, and substitutes a non-executable placeholder
' when construction fails.
Imports galvolin.bu.dms.Data.DataSources
Imports talrevik.central.[global].definitions
Imports talrevik.central.routines

Namespace Data.Maintainance

    Public Class MaintainanceService

        ''' <summary>
        ''' Filled only in the shared constructor. Keys compare case-sensitively, as with the
        ''' default Dictionary comparer.
        ''' </summary>
        Private Shared _BugFixes As New Dictionary(Of String, IMaintainanceJob)
        Public Const COULD_NOT_LOAD_MAINTAINANCE_JOB_ERROR As String = "COULD_NOT_LOAD_MAINTAINANCE_JOB_ERROR"
        ''' <summary>
        ''' Failure text handed to every placeholder job that InitJobs creates; it holds the
        ''' constant key rather than a readable message.
        ''' </summary>
        Private Shared _FailureMessage As String = MaintainanceService.COULD_NOT_LOAD_MAINTAINANCE_JOB_ERROR

        Shared Sub New()
            Dim ReprodMailAnlagenJob As New Data.Maintainance.General.clsReprodMailAnlagen
            _BugFixes.Add(ReprodMailAnlagenJob.Name, ReprodMailAnlagenJob)
        End Sub

        Public Shared Sub ExecuteAll()

            For Each BugFixEntry In _BugFixes
                If BugFixEntry.Value.CanExecute Then
                    BugFixEntry.Value.Execute()
                End If

            Next

        End Sub

        ''' <summary>
        ''' A name that is not registered is ignored without any error.
        ''' </summary>
        Public Shared Sub Execute(ByVal bugfixname As String)

            If _BugFixes.ContainsKey(bugfixname) Then

                Dim BugFix As IMaintainanceJob = _BugFixes.Item(bugfixname)

                If BugFix.CanExecute Then
                    BugFix.Execute()
                End If

            End If

        End Sub

        'hole dir die wartungsprogramme
        Public Shared Function InitJobs(ByVal ds As DataSources.DMSDocumentDataSourceBase, ByVal jobTypes As IEnumerable(Of Object)) As Dictionary(Of String, IMaintainanceJob)

            Dim jobs As New Dictionary(Of String, IMaintainanceJob)

            For Each jobType In jobTypes

                If jobType IsNot Nothing Then

                    ' Each entry must be a Type. Any other object fails this conversion outside
                    ' the Try, which ends the whole call.
                    Dim thejobtype As Type = jobType

                    Try
                        ' When the runtime setting read here contains its marker text,
                        ' construction is aborted on purpose, so this type goes through the
                        ' placeholder path below.
                        If galvolin.common.ramain.RARuntime.Instance.RADat(14790).Contains("#14790#") Then
                            Throw New Exception("Test")
                        End If

                        ' The data source is the only constructor argument. A type without a
                        ' constructor that accepts that object's runtime type throws here and gets
                        ' a placeholder.
                        Dim job As IMaintainanceJob = Activator.CreateInstance(thejobtype, New Object() {ds})
                        ' The key comes from the constructed job's Name property, not from its
                        ' JobName attribute.
                        jobs.Add(job.Name, job)

                    Catch exJobConstructor As Exception

                        ErrorMessage(exJobConstructor)

                        ' Eintrag einen Dummy Jobs. Die Fehlermeldung wird dann zu interessanter Stelle generiert
                        For Each nameAttribute As JobNameAttribute In thejobtype.GetCustomAttributes(GetType(JobNameAttribute), False)
                            jobs.Add(nameAttribute.Name, New Maintainance.General.NonExecutableDummyJob(nameAttribute.Name, _FailureMessage))
                            Exit For

                        Next

                    End Try

                End If

            Next

            Return jobs

        End Function


        End Class

End Namespace
