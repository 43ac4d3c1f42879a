' Lets the user pick a letterhead number from a combo box that is filled when the object is
' constructed. The constructor loads entries through clsBKsWW and binds them to ComboBox1.
' BriefKopfNummer then reads and sets the selection through each entry's BKNr value. The mode and
' Prg properties only store the values that callers assign.
Imports System.Collections.Generic
Imports System.Linq
Imports System.Windows.Forms
Imports galvolin.common
Namespace ui
Friend Class BKList

    Enum ENUM_ANZEIGEMODUS
        ENUM_ANZEIGEMODUS_BRIEFKÖPFE
        ENUM_ANZEIGEMODUS_FORMULARE
        ENUM_ANZEIGEMODUS_WDM
    End Enum

    Enum ENUM_BKMODUS
        ENUM_BKMODUS_0
        ENUM_BKMODUS_1
        ENUM_BKMODUS_2

    End Enum

    Property BriefKopfNummer As Integer
        Get
            ' SelectedValue is an Object that is converted implicitly to Integer; with no
            ' selection it is Nothing, which converts to 0.
            BriefKopfNummer = ComboBox1.SelectedValue
        End Get
        Set(ByVal value As Integer)
            ComboBox1.SelectedValue = value
        End Set
    End Property

    Dim iAnzeigeModus As ENUM_ANZEIGEMODUS = ENUM_ANZEIGEMODUS.ENUM_ANZEIGEMODUS_BRIEFKÖPFE
    Dim iBKModus As ENUM_BKMODUS = ENUM_BKMODUS.ENUM_BKMODUS_0


    ''' <summary>
    '''  Welcher Briefkopftyp Verwendung kommt
    ''' </summary>
    Property BeiAnzeigeBriefkoepfe As ENUM_BKMODUS
        Get
            Return iBKModus
        End Get
        Set(ByVal value As ENUM_BKMODUS)
            iBKModus = value
        End Set
    End Property

    Property AnzeigeModus As ENUM_ANZEIGEMODUS
        Get
            Return iAnzeigeModus
        End Get
        Set(value As ENUM_ANZEIGEMODUS)
            iAnzeigeModus = value
        End Set
    End Property


    Dim iPrg As Int32 = 0
    Property Prg As Int32
        Get
            Return iPrg
        End Get
        Set(value As Int32)
            iPrg = value
        End Set
    End Property

    Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        Dim aList As List(Of clsBKsWW.ComboFeldEintrag)
        ' The entries are copied into a new list before the Using block disposes the loader, so
        ' the combo binds to a list that outlives it; a failure while loading happens outside the
        ' Try and leaves the constructor.
        Using q As New clsBKsWW(Me.Name)
            aList = New List(Of clsBKsWW.ComboFeldEintrag)(q.LoadBriefkopfNummer)
        End Using


        Dim mTrace As common.xptrace.XPTrace = New common.xptrace.XPTrace(Me.Name, contracts.XPtraceAssemblyDebug.Textverarbeitung)
        If mTrace.RADebugFlag() Then mTrace.Monitor("New")

        Try
            If Not aList Is Nothing Then
                If mTrace.RADebugFlag() Then
                    mTrace.Monitor("New", "Listenanzahl: " & aList.Count.ToString())
                End If


                ' Each entry shows its Anzeige text and yields its BKNr as the selected value.
                ComboBox1.DataSource = aList
                ComboBox1.DisplayMember = "Anzeige"
                ComboBox1.ValueMember = "BKNr"
            Else
                If mTrace.RADebugFlag() Then
                    mTrace.Monitor("New", "Leere Liste")
                End If

            End If

        Catch ex As Exception
            ' Binding errors are swallowed and traced only when the message-box debug flag is on.
            If mTrace.RADebugFlag(contracts.XPtraceSysDebug.DebugMsgBox) Then mTrace.Monitor("New", "fill Combo", ex.Message)
        End Try

        If mTrace.RADebugFlag() Then mTrace.Monitor("New", "Ende")

    End Sub

End Class
End Namespace
