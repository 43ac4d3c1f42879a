Imports System.IO
Imports System.Printing
Imports System.Drawing.Printing
Imports System.Drawing.Configuration
Imports System.Runtime.Serialization.Formatters.Soap
Imports galvolin.common.contracts
Imports System.Xml
Imports galvolin.common.sys.Security

Namespace Printing
    ''' <summary>
    ''' This class is used to change the default print 
    ''' ticket for the selected printer 
    ''' </summary> 
    Public Class PrintTicketModifier

        Dim _PrintQueue As PrintQueue

        Dim _xmlDoc As XmlDocument
        Dim _pqcaps_xmlNameSpaceManager As XmlNamespaceManager

        Dim _xmlPrintTicket As XmlDocument
        Dim _pt_xmlNameSpaceManager As XmlNamespaceManager

        Dim _printerCapabilities As PrintCapabilities

        Const Xpath_MediaSizeWidth = "psf:ScoredProperty[@name='psk:MediaSizeWidth']"
        Const Xpath_MediaSizeHeight = "psf:ScoredProperty[@name='psk:MediaSizeHeight']"
        Const Xpath_MediaSizeOption = "//psf:Feature[@name='psk:PageMediaSize']/psf:Option"

        Private Shared ReadOnly _Tracer As Logging.Tracer = New Logging.Tracer("PrintTicketModifier", XPTraceAssemblyDebug.DEBUG_PRINT_TICKET_MODIFIER)

        ''' <summary>
        ''' Constructor
        ''' </summary> 
        ''' <param name="pq">System.Printing.PrintQueue object</param> 
        Sub New(ByVal pq As PrintQueue)
            MyBase.New()
            _PrintQueue = pq

            _xmlDoc = New XmlDocument

            ' The capabilities XML is read once here. Bin and paper-size lookups always use this
            ' snapshot, while _printerCapabilities is fetched again on every _loadXml.
            Using ms = pq.GetPrintCapabilitiesAsXml
                _xmlDoc.Load(ms)
            End Using

            _pqcaps_xmlNameSpaceManager = New XmlNamespaceManager(_xmlDoc.NameTable)
            ' Only the root element's prefix is registered. The psf: prefix in the XPath queries
            ' therefore resolves only when the root element of the document uses that prefix.
            _pqcaps_xmlNameSpaceManager.AddNamespace(_xmlDoc.DocumentElement.Prefix, _xmlDoc.DocumentElement.NamespaceURI)

            _loadXml(pq.DefaultPrintTicket)

            _printerCapabilities = pq.GetPrintCapabilities()
        End Sub

        ''' <summary>
        ''' Returns the print capabilities of the Printer Queue
        ''' </summary> 
        ''' <value></value>
        ''' <returns>PrintCapabilities object</returns>
        ''' <remarks></remarks>
        ReadOnly Property PrintCapabilities As PrintCapabilities
            Get
                Return _printerCapabilities
            End Get
        End Property

        ''' <summary>
        ''' Configures the print ticket for the given printer settings 
        ''' </summary> 
        ''' <param name="printerSettings">PrinterSettings class</param> 
        Sub ConfigurePrintTicket(ByVal printerSettings As PrinterSettings)
            ' Configure the default pt
            _loadXml(Me.PrintTicket)

            'set the input bin.
            _SetInputBins(printerSettings)

            'set the paper size.
            _SetPaperSize(printerSettings)

            ' get the final pt
            ' the final pt reflects the changes of the paper size and the input bins as the values are already set.
            _PrintTicket = Nothing
            ' Bins and size are edited in the XML, but the remaining settings go through typed
            ' properties on this object. That is why the XML edits must come first, and why this
            ' object has to be loaded back into the XML afterwards.
            Dim pt As PrintTicket = Me.PrintTicket
            _SetCollation(printerSettings, pt)
            _SetCopies(printerSettings, pt)
            _SetDuplex(printerSettings, pt)
            _SetPageOrientation(printerSettings, pt)
            _SetOutputColor(printerSettings, pt)
            _SetOutputQuality(printerSettings, pt)

            ' load the final print ticket
            _loadXml(pt)

            ' The cache is cleared so the next read builds a new ticket from the reloaded XML
            ' instead of handing out the instance edited above.
            _PrintTicket = Nothing
        End Sub


        ''' <summary>
        ''' Validates the print ticket against the device capabilities for the given printer settings. 
        ''' Validation with the driver means merging an asymmetric constraint-based print ticket 
        ''' with a symmetric print ticket that contains a subset of the print ticket options and parameters. 
        ''' If either of the print tickets contains a print ticket option or parameter that conflicts with 
        ''' output capabilities of the other but applies to them both, the validated print ticket has a composite of 
        ''' the options and parameters of the originating print tickets and the ConflictStatus property of the resulting 
        ''' validation result is set to ConflictStatus.ConflictResolved.
        ''' </summary>
        ''' <param name="printerSettings">PrinterSettings class</param> 
        ''' <returns>System.Printing.ValidationResult object</returns> 
        Function ValidatePrintTicketFor(ByVal printerSettings As PrinterSettings) As ValidationResult
            Dim result As ValidationResult
            Dim pt As PrintTicket = Me.PrintTicket

            Dim count = 0
            ' The loop runs at most twice. On the first logged conflict the configured ticket is
            ' rebuilt and validated again. If a second conflict is logged, the loop ends with
            ' count 2 and pt remains the rebuilt ticket rather than the validated one.
            Do
                result = _PrintQueue.MergeAndValidatePrintTicket(pt, Nothing)

                ' MergeAndValidatePrintTicket updates the ticket that is passed in, so after a
                ' conflict with the debug flag set, pt may already hold the merged values. When
                ' the flag is off, a resolved conflict takes the Else branch and the validated
                ' ticket is adopted at once.
                If result.ConflictStatus = ConflictStatus.ConflictResolved AndAlso mMain.clsDebug.RADebugFlag() Then
                    'the call to MergeAndValidatePrintTicket will update the given print ticket (pt)
                    '  we should reset them too
                    _Tracer.LogErr("Validation of PrintTicket caused a Conflict. Printtickets before and after validation are saved in %temp%")
                    ' The before and after dumps share one tick value so the two files of a
                    ' conflict can be paired.
                    Dim date_unique = Now.Ticks

                    Using str = pt.GetXmlStream()
                        File.WriteAllBytes(Path.Combine(Path.GetTempPath(), $"PrnTktBef-{_PrintQueue.Name}-{date_unique}.xml"), str.ToArray())
                    End Using

                    Using str = result.ValidatedPrintTicket.GetXmlStream()
                        File.WriteAllBytes(Path.Combine(Path.GetTempPath(), $"PrnTktAft-{_PrintQueue.Name}-{date_unique}.xml"), str.ToArray())
                    End Using

                    'to avoid unknown ticket state, we do a re-set here
                    'we do the same as in ConfigurePrintTicket
                    'apply the original print ticket (after configured), before validating again
                    If count = 0 Then
                        ' This reapplies the XML-level edits in the same order as
                        ' ConfigurePrintTicket. Bins and size must be written to the XML before
                        ' the ticket object is rebuilt from it.
                        _loadXml(pt)

                        _SetInputBins(printerSettings)
                        _SetPaperSize(printerSettings)

                        ' Without clearing the cache, Me.PrintTicket would return the stale
                        ' instance instead of one built from the XML just reloaded.
                        _PrintTicket = Nothing
                        pt = Me.PrintTicket
                    End If
                Else
                    pt = result.ValidatedPrintTicket
                    Exit Do
                End If
                count += 1

            Loop While count < 2

            ' The XML must end up matching the ticket that is returned, because later reads of
            ' PrintTicket are built from the XML.
            _loadXml(pt)

            _PrintTicket = Nothing

            Return result
        End Function


        Dim _PrintTicket As PrintTicket = Nothing
        ''' <summary>
        ''' Returns the print ticket
        ''' </summary> 
        ''' <value></value> 
        ''' <returns>PrintTicket object</returns> 
        ReadOnly Property PrintTicket As PrintTicket
            Get
                ' The ticket is built lazily from _xmlPrintTicket and cached. Any code that
                ' replaces or edits that XML must set _PrintTicket to Nothing, because _loadXml
                ' and ModifyFeature do not clear it themselves.
                If _PrintTicket Is Nothing Then
                    Using ms As MemoryStream = New MemoryStream
                        _xmlPrintTicket.Save(ms)
                        ' The stream is rewound after Save, otherwise the PrintTicket constructor
                        ' would start reading at the end.
                        ms.Position = 0

                        _PrintTicket = New PrintTicket(ms)
                    End Using
                End If
                Return _PrintTicket
            End Get
        End Property

        ''' <summary>
        ''' Returns the print queues
        ''' </summary> 
        ''' <param name="printQueueTypes">flags of requested print types</param> 
        ''' <returns>collection of System.Printing.PrintQueue objects</returns> 
        Shared Function GetPrintQueues(ByVal ParamArray printQueueTypes As EnumeratedPrintQueueTypes()) As Dictionary(Of String, PrintQueue)
            ' The parameterless PrintServer refers to the local print server.
            Dim printServer As New PrintServer()
            Dim printQueues As PrintQueueCollection
            printQueues = printServer.GetPrintQueues(printQueueTypes)
            ' Queues are keyed by share name when one is set, otherwise by queue name.
            ' ToDictionary throws if two queues produce the same key.
            Return printQueues.ToDictionary(Of String)(Function(pq)
                                                           If Not String.IsNullOrEmpty(pq.ShareName) Then
                                                               Return pq.ShareName
                                                           End If
                                                           Return pq.Name
                                                       End Function)
        End Function

        ''' <summary>
        ''' Returns the print queues hosted by the print server
        ''' </summary> 
        ''' <returns>collection of System.Printing.PrintQueue objects</returns> 
        Shared Function GetPrintQueues() As Dictionary(Of String, PrintQueue)
            Dim printServer As New PrintServer()
            Dim printQueues As PrintQueueCollection
            printQueues = printServer.GetPrintQueues()
            Return printQueues.ToDictionary(Of String)(Function(pq)
                                                           If Not String.IsNullOrEmpty(pq.ShareName) Then
                                                               Return pq.ShareName
                                                           End If
                                                           Return pq.Name
                                                       End Function)
        End Function

        ''' <summary>
        ''' Modify the print ticket feature with desired value
        ''' </summary> 
        ''' <param name="featureName">name of the feature</param> 
        ''' <param name="newValue">name of the new option</param> 
        Private Sub ModifyFeature(ByVal featureName As String, ByVal newValue As String)
            ' featureName is placed inside single quotes in the XPath, so it must not itself
            ' contain a quote. Only the first matching Option is changed.
            Dim _xpath = $"//psf:Feature[@name='{featureName}']/psf:Option"
            Dim xmlNode As XmlNode = _xmlPrintTicket.SelectSingleNode(_xpath, _pt_xmlNameSpaceManager)
            ' If the feature is absent from the ticket, nothing happens; this method never adds a
            ' feature.
            If xmlNode IsNot Nothing AndAlso xmlNode.Attributes("name").Value <> newValue Then
                xmlNode.Attributes("name").Value = newValue
            End If
        End Sub

        ''' <summary>
        ''' Modify the print ticket with desired papersize, height and width
        ''' </summary> 
        ''' <param name="paperName"></param> 
        ''' <param name="ps">PaperSize object</param> 
        Private Sub ModifyPaperSize(ByVal paperName As String, ByVal ps As PaperSize)
            Dim moXMLRoot As XmlNode = _xmlPrintTicket.SelectSingleNode(Xpath_MediaSizeOption, _pt_xmlNameSpaceManager)
            ' Width and height are rewritten only when the option name changes. A size missing
            ' from the ticket is left alone.
            If moXMLRoot IsNot Nothing AndAlso moXMLRoot.Attributes("name").Value <> ps.Name Then
                moXMLRoot.Attributes("name").Value = ps.Name

                ' This expects the option to carry both scored properties; if one is missing, the
                ' call raises NullReferenceException.
                moXMLRoot.SelectSingleNode(Xpath_MediaSizeWidth & "/psf:Value", _pt_xmlNameSpaceManager).InnerText = ps.MediaSizeWidth.ToString
                moXMLRoot.SelectSingleNode(Xpath_MediaSizeHeight & "/psf:Value", _pt_xmlNameSpaceManager).InnerText = ps.MediaSizeHeight.ToString
            End If
        End Sub

        Private Sub _loadXml(ByVal pt As PrintTicket)
            _xmlPrintTicket = New XmlDocument
            _xmlPrintTicket.Load(pt.GetXmlStream)

            _pt_xmlNameSpaceManager = New XmlNamespaceManager(_xmlPrintTicket.NameTable)
            _pt_xmlNameSpaceManager.AddNamespace(_xmlPrintTicket.DocumentElement.Prefix, _xmlPrintTicket.DocumentElement.NamespaceURI)

            'obtain the Printer Capabilities
            _printerCapabilities = _PrintQueue.GetPrintCapabilities
        End Sub

        ''' <summary>
        ''' Returns the available input bins for the printer
        ''' </summary> 
        ''' <returns>collection of input bins</returns> 
        Private Function GetInputBins() As Dictionary(Of String, String)
            Dim inputBins As New Dictionary(Of String, String)

            Dim moXMLOptions As XmlNodeList =
                _xmlDoc.SelectNodes("//psf:Feature[@name='psk:JobInputBin']/psf:Option/psf:Property", _pqcaps_xmlNameSpaceManager)

            For Each xmlOption As XmlNode In moXMLOptions
                ' The key is the display text held in the option's property, and the value is the
                ' option's first attribute, which is expected to be its name. Two bins with the
                ' same display text make Add throw.
                inputBins.Add(xmlOption.LastChild.InnerText, xmlOption.ParentNode.Attributes(0).Value)
            Next
            Return inputBins
        End Function

        ''' <summary>
        ''' Returns the available papers sizes for the printer
        ''' </summary> 
        ''' <returns>collection of paper size</returns> 
        Private Function GetPaperSizes() As Dictionary(Of String, PaperSize)

            Dim paperSizes As New Dictionary(Of String, PaperSize)

            Dim moXMLOptions As XmlNodeList =
                _xmlDoc.SelectNodes(Xpath_MediaSizeOption, _pqcaps_xmlNameSpaceManager)

            For Each xmlOption As XmlNode In moXMLOptions
                Dim _propname = xmlOption.SelectSingleNode("psf:Property", _pqcaps_xmlNameSpaceManager)
                If _propname IsNot Nothing Then
                    ' Options without a Property are skipped, and a repeated display name makes
                    ' Add throw. Print Schema sizes are in micrometres, so A4 gives a width of
                    ' 210000 and a height of 297000.
                    paperSizes.Add(_propname.LastChild.InnerText,
                                   New PaperSize() With {
                                        .Name = xmlOption.Attributes("name").Value,
                                        .MediaSizeWidth = Convert.ToInt32(xmlOption.SelectSingleNode(Xpath_MediaSizeWidth, _pqcaps_xmlNameSpaceManager).LastChild.InnerText),
                                        .MediaSizeHeight = Convert.ToInt32(xmlOption.SelectSingleNode(Xpath_MediaSizeHeight, _pqcaps_xmlNameSpaceManager).LastChild.InnerText)
                                   })
                End If
            Next

            Return paperSizes
        End Function


        ''' <summary>
        ''' Set the paper size for the printer
        ''' </summary> 
        ''' <param name="ps">Printer setting class</param> 
        Private Sub _SetPaperSize(ByVal ps As PrinterSettings)
            ' With no paper size chosen, the ticket's size stays unchanged.
            If ps.DefaultPageSettings.PaperSize Is Nothing Then Return

            Dim _sizes As Dictionary(Of String, PaperSize) = GetPaperSizes()
            Dim _size As PaperSize = Nothing
            ' The match is on the display name, exact and case-sensitive. When nothing matches,
            ' the ticket keeps its current size.
            If _sizes.TryGetValue(ps.DefaultPageSettings.PaperSize.PaperName, _size) Then
                ModifyPaperSize(ps.DefaultPageSettings.PaperSize.PaperName, _size)
            End If
        End Sub


        ''' <summary>
        ''' set the input bin. 
        ''' </summary> 
        ''' <param name="ps">Printer setting class</param> 
        Private Sub _SetInputBins(ByVal ps As PrinterSettings)
            Dim _inputBins As Dictionary(Of String, String) = GetInputBins()
            Dim _inputBin As String = Nothing
            ' The source name is trimmed and then matched exactly, case-sensitively. When nothing
            ' matches, the bin stays unchanged.
            If _inputBins.TryGetValue(ps.DefaultPageSettings.PaperSource.SourceName.Trim, _inputBin) Then
                ModifyFeature("psk:JobInputBin", _inputBin)
            End If
        End Sub


        ''' <summary>
        ''' set the number of copies
        ''' </summary> 
        ''' <param name="ps">Printer setting class</param> 
        ''' <param name="pt">Printticket</param> 
        Private Sub _SetCopies(ByVal ps As PrinterSettings, ByVal pt As PrintTicket)
            ' The copy count is set without checking it against the printer's capabilities.
            pt.CopyCount = ps.Copies
        End Sub

        ''' <summary>
        ''' set Collate variable.
        ''' </summary>
        ''' <param name="ps">Printer setting class</param>
        ''' <param name="pt">Print ticket</param>
        Private Sub _SetCollation(ByVal ps As PrinterSettings, ByVal pt As PrintTicket)
            ' Collation is written only when the printer offers both choices; otherwise the
            ' ticket's value is kept.
            If _printerCapabilities.CollationCapability.Contains(Collation.Collated) And _printerCapabilities.CollationCapability.Contains(Collation.Uncollated) Then
                pt.Collation = If(ps.Collate, Collation.Collated, Collation.Uncollated)
            End If
        End Sub

        ''' <summary>
        ''' set the duplex settings.
        ''' </summary> 
        ''' <param name="ps">Printer setting class</param> 
        ''' <param name="pt">Print ticket</param> 
        Private Sub _SetDuplex(ByVal ps As PrinterSettings, ByVal pt As PrintTicket)

            ' When CanDuplex is False, or Duplex is Default, the ticket's duplexing stays
            ' unchanged.
            If Not ps.CanDuplex Then Exit Sub

            Select Case ps.Duplex
                Case Duplex.Simplex
                    If _printerCapabilities.DuplexingCapability.Contains(Duplexing.OneSided) Then pt.Duplexing = Duplexing.OneSided
                ' Horizontal maps to a short-edge flip and Vertical to a long-edge flip.
                Case Duplex.Horizontal
                    If _printerCapabilities.DuplexingCapability.Contains(Duplexing.TwoSidedShortEdge) Then pt.Duplexing = Duplexing.TwoSidedShortEdge
                Case Duplex.Vertical
                    If _printerCapabilities.DuplexingCapability.Contains(Duplexing.TwoSidedLongEdge) Then pt.Duplexing = Duplexing.TwoSidedLongEdge
            End Select
        End Sub

        ''' <summary>
        ''' set the output color.
        ''' </summary> 
        ''' <param name="ps">Printer setting class</param> 
        ''' <param name="pt">Print ticket</param> 
        Private Sub _SetOutputColor(ByVal ps As PrinterSettings, ByVal pt As PrintTicket)
            ' Only colour is ever requested. A False setting leaves the ticket's OutputColor as it
            ' was.
            If ps.DefaultPageSettings.Color Then
                If _printerCapabilities.OutputColorCapability.Contains(OutputColor.Color) Then
                    pt.OutputColor = OutputColor.Color
                End If
            End If
        End Sub

        ''' <summary>
        ''' set the page orientation setting.
        ''' </summary>
        ''' <param name="ps">Printer setting class</param> 
        ''' <param name="pt">Print ticket</param> 
        Private Sub _SetPageOrientation(ByVal ps As PrinterSettings, ByVal pt As PrintTicket)
            If ps.DefaultPageSettings.Landscape Then
                ' An angle of 90 selects the plain orientation. Any other value, including 270 or
                ' 0, selects the reverse variant, in both the landscape and the portrait branch.
                If ps.LandscapeAngle = 90 Then
                    If _printerCapabilities.PageOrientationCapability.Contains(PageOrientation.Landscape) Then
                        pt.PageOrientation = PageOrientation.Landscape
                    End If
                Else
                    If _printerCapabilities.PageOrientationCapability.Contains(PageOrientation.ReverseLandscape) Then
                        pt.PageOrientation = PageOrientation.ReverseLandscape
                    End If
                End If
            Else
                If ps.LandscapeAngle = 90 Then
                    If _printerCapabilities.PageOrientationCapability.Contains(PageOrientation.Portrait) Then
                        pt.PageOrientation = PageOrientation.Portrait
                    End If
                Else
                    If _printerCapabilities.PageOrientationCapability.Contains(PageOrientation.ReversePortrait) Then
                        pt.PageOrientation = PageOrientation.ReversePortrait
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' set the output quality setting.
        ''' </summary>
        ''' <param name="ps">Printer setting class</param> 
        ''' <param name="pt">Print ticket</param> 
        Private Sub _SetOutputQuality(ByVal ps As PrinterSettings, ByVal pt As PrintTicket)
            ' Medium maps to Normal, Low to Fax and Custom to Automatic. A kind the printer does
            ' not support leaves the quality unchanged.
            Select Case ps.DefaultPageSettings.PrinterResolution.Kind
                Case PrinterResolutionKind.High
                    If _printerCapabilities.OutputQualityCapability.Contains(OutputQuality.High) Then
                        pt.OutputQuality = OutputQuality.High
                    End If
                Case PrinterResolutionKind.Medium
                    If _printerCapabilities.OutputQualityCapability.Contains(OutputQuality.Normal) Then
                        pt.OutputQuality = OutputQuality.Normal
                    End If
                Case PrinterResolutionKind.Low
                    If _printerCapabilities.OutputQualityCapability.Contains(OutputQuality.Fax) Then
                        pt.OutputQuality = OutputQuality.Fax
                    End If
                Case PrinterResolutionKind.Draft
                    If _printerCapabilities.OutputQualityCapability.Contains(OutputQuality.Draft) Then
                        pt.OutputQuality = OutputQuality.Draft
                    End If
                Case PrinterResolutionKind.Custom
                    If _printerCapabilities.OutputQualityCapability.Contains(OutputQuality.Automatic) Then
                        pt.OutputQuality = OutputQuality.Automatic
                    End If
            End Select
        End Sub


        ''' <summary>
        ''' Class to hold the information about the paper sizes.
        ''' </summary>
        Private Class PaperSize

            Public Property Name As String

            Public Property MediaSizeWidth As Integer

            Public Property MediaSizeHeight As Integer

        End Class
    End Class
End Namespace
