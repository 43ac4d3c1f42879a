' Finds file-conversion and OCR components at runtime by loading plugin assemblies from the
' application base directory and the RAPlatz .NET program directory. For file converters, it
' reflects over matching DLLs for types that implement IFileConversionFactory. The file-type pairs
' they support go into a shared dictionary that maps each pair to its assembly and factory type,
' so later requests skip the scan. OCR engines are found through a MEF CompositionContainer that
' is built once over matching DLLs. Its exports feed the cached engine list, the default engine
' name and CreateOCREngine. Once registered, an AssemblyResolve handler lets dependent assemblies
' load from the program directory.
Imports System.ComponentModel.Composition
Imports System.ComponentModel.Composition.Hosting
Imports System.ComponentModel.Composition.Primitives
Imports System.IO
Imports System.Reflection

Imports galvolin.common.contracts
Imports galvolin.common.ramain

''' <summary>
''' Implements IEqualityComparer so that an instance can serve as the key comparer of the shared
''' converter dictionary.
''' </summary>
Public Class FileConverterFactory
    Implements Generic.IEqualityComparer(Of FileConversionTypes.FileTypePair)

    ''' <summary>
    ''' Directory.GetFiles wildcard that selects the converter plugin DLLs in each searched
    ''' directory.
    ''' </summary>
    Private Const __FILECONVERTER_ASSEMBLY_PATTERN__ As String = "talrevik.central.generic.output.fileconversion.*.dll"

    ''' <summary>
    ''' Keeps an assembly together with a factory type, so that a cached pair can create a fresh
    ''' factory without another directory scan.
    ''' </summary>
    Private Class AsmType
        Friend Assembly As Assembly
        Friend Type As Type
    End Class

    ''' <summary>
    ''' Shared cache from file-type pair to factory. It is filled only by _LoadConverter, and the
    ''' first factory that registers a pair keeps it.
    ''' </summary>
    Private Shared _fileConverter As New Generic.Dictionary(Of FileConversionTypes.FileTypePair, AsmType)(New FileConverterFactory())


    ''' <summary>
    ''' Returns a new converter for the pair, or Nothing when no loaded factory supports it.
    ''' </summary>
    Friend Shared Function CreateInstance(filetypePair As FileConversionTypes.FileTypePair) As FileConversionTypes.IFileConversion


        ' The entry trace here and the exit trace in Finally bracket the call, even when an
        ' exception leaves it.
        If (clsDebug.RADebugFlag(RAGlobalSys.xptraceSysDebug)) Then clsDebug.Monitor("FileConverterFactory.CreateInstance_New")

        Try

            Dim converterType As AsmType = Nothing
            Dim fileConverter As FileConversionTypes.IFileConversion = Nothing
            ' A pair that no factory supports never enters the dictionary, so every request for it
            ' repeats the full scan.
            If _fileConverter Is Nothing OrElse Not _fileConverter.ContainsKey(filetypePair) Then

                ' The factory's own assembly comes first in the scan order, then the base
                ' directory, then the program directory.
                Dim assemblies As IEnumerable(Of Assembly) = {Assembly.GetAssembly(GetType(FileConverterFactory))}
                Dim directories = {RARuntime.Instance.RAAddBackSlash(AppDomain.CurrentDomain.BaseDirectory),
                                   RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sNETProgramDir)}

                ' Distinct ignores case, so that a program directory equal to the base directory
                ' is scanned only once. A directory that does not exist makes GetFiles throw out
                ' of this method.
                For Each sourceDir As String In directories.Distinct(StringComparer.OrdinalIgnoreCase)
                    Dim asarray = Directory.GetFiles(sourceDir, __FILECONVERTER_ASSEMBLY_PATTERN__)
                    If asarray.Any Then
                        ' Concat and Select are lazy, so LoadFrom runs only when _LoadConverter
                        ' enumerates the sequence.
                        assemblies = assemblies.Concat(asarray.Select(Function(item As String) Reflection.Assembly.LoadFrom(item)))
                    End If
                Next

                fileConverter = _LoadConverter(assemblies, filetypePair)
                Return fileConverter

            Else
                converterType = _fileConverter(filetypePair)
                ' Creates the factory by its full type name and asks it for a converter, so every
                ' call gets a new converter instance.
                fileConverter = CType(converterType.Assembly.CreateInstance(converterType.Type.ToString), FileConversionTypes.IFileConversionFactory).CreateInstance
                Return fileConverter
            End If
        Finally
            If (clsDebug.RADebugFlag(RAGlobalSys.xptraceSysDebugExit)) Then clsDebug.Monitor("FileConverterFactory.CreateInstance_New")
        End Try

    End Function

    ''' <summary>
    ''' Walks the types of every assembly and registers the pairs of each IFileConversionFactory it
    ''' finds. It returns a converter from the first factory, in scan order, that lists the
    ''' requested pair.
    ''' </summary>
    Private Shared Function _LoadConverter(assemblies As IEnumerable(Of Assembly), filetypePair As FileConversionTypes.FileTypePair) As FileConversionTypes.IFileConversion

        Dim currentAsmType As AsmType = Nothing
        Dim selectedFileConverter As FileConversionTypes.IFileConversion = Nothing

        For Each asm As Assembly In assemblies

            Dim types As Type()
            Try
                types = asm.GetTypes
            Catch rtle As System.Reflection.ReflectionTypeLoadException
                ' stellt sich aussen heraus, dass "einige" Dateien unterschiedlich und zu alt sind!
                ' fehlermeldung ausgeben!!!
                MsgBox(rtle.Message, MsgBoxStyle.Critical, asm.FullName)
                ' After the message box, this logs the failure and each loader exception. The
                ' rethrow then ends the whole scan, so later assemblies are not examined.
                Helper.ErrorMessage(rtle, asm.FullName(), True)
                For Each loaderException As Exception In rtle.LoaderExceptions
                    Helper.ErrorMessage(loaderException, True)
                Next
                Throw
            End Try

            For Each clsType In types

                ' The interface is matched by its simple name, not by type identity.
                If (clsType.GetInterface("IFileConversionFactory") IsNot Nothing) Then
                    currentAsmType = New AsmType()
                    currentAsmType.Assembly = asm
                    currentAsmType.Type = clsType

                    ' Hier könnten wir ja nun auf die Unterstützten Formatkombinationen
                    ' zugreifen. Die sind aber nur XP-Interne Bez. und nur Teile eines Strings
                    Try
                        ' A type that cannot be created or cast, or that yields Nothing, throws
                        ' here or at the next line and is skipped by the Catch. Pairs added before
                        ' such a failure stay cached.
                        Dim instance As FileConversionTypes.IFileConversionFactory =
                            CType(asm.CreateInstance(clsType.ToString), FileConversionTypes.IFileConversionFactory)
                        If (instance.SupportedFileTypePairs IsNot Nothing) Then
                            Dim t As FileConversionTypes.FileTypePair
                            For Each t In instance.SupportedFileTypePairs
                                ' ContainsKey keeps the earlier mapping when two factories support
                                ' the same pair.
                                If Not _fileConverter.ContainsKey(t) Then
                                    _fileConverter.Add(t, currentAsmType)
                                End If
                                ' Each supported pair is checked against the request. Only the
                                ' first match creates a converter, but the loop goes on so that
                                ' all pairs of this factory get cached.
                                If selectedFileConverter Is Nothing And filetypePair.Equals1(t) Then selectedFileConverter = instance.CreateInstance()
                            Next
                        End If

                    Catch ex As Exception
                        ' currentAsmType was set before the Try, so the name of the failing type
                        ' is available for the trace.
                        mMain.clsDebug.Monitor("FileConverterFactory.CreateInstance_New:" & currentAsmType.Type.Name & " nicht verwendbar!")
                    End Try

                End If
            Next
        Next

        Return selectedFileConverter
    End Function


    ''' <summary>
    ''' Converts srcfile to destFileType and returns the converter's result, or Nothing when no
    ''' converter supports the pair.
    ''' </summary>
    <Obsolete()>
    Friend Shared Function Convert(
                srcfile As String, srcFileType As FileType,
                destfile As String, destFileType As FileType,
                bitsPerPixel As Integer, resolution As Single,
                pdfSpecification As PDFSpecification) As String

        Dim converter As FileConversionTypes.IFileConversion = CreateInstance(New FileConversionTypes.FileTypePair(srcFileType, destFileType))

        If (converter IsNot Nothing) Then
            ' 20081006 Such einen Output-File-Namen bauen ...
            If Not String.IsNullOrEmpty(destfile) Then
                ' An existing target is deleted first. Without a target, a temp file with the
                ' extension of the destination type and the prefix "LT" is used.
                If IO.File.Exists(destfile) Then General.FileSystem.KillFile(destfile, True)
            Else
                destfile = General.FileSystem.GetTempFile(RAFileHelper.GetFileExtension(destFileType), "LT")
            End If
            Try
                Convert = converter.Convert(srcfile, destfile, destFileType, bitsPerPixel, resolution, pdfSpecification)
            Catch ex As Exception
                ' Conversion errors are reported and then passed on to the caller.
                Helper.ErrorMessage(ex)
                Throw
            End Try
        Else
            Convert = Nothing
        End If


    End Function

    ''' <summary>
    ''' Delegates to FileTypePair's own Equals, so dictionary lookups follow that type's notion of
    ''' equality.
    ''' </summary>
    Friend Function Equals(x As FileConversionTypes.FileTypePair, y As FileConversionTypes.FileTypePair) As Boolean Implements IEqualityComparer(Of FileConversionTypes.FileTypePair).Equals
        Return x.Equals(y)
    End Function

    ''' <summary>
    ''' The hash is computed from both file types of the pair. Pairs that Equals treats as equal
    ''' must hash alike, or cached entries would not be found.
    ''' </summary>
    Friend Function GetHashCode(obj As FileConversionTypes.FileTypePair) As Integer Implements IEqualityComparer(Of FileConversionTypes.FileTypePair).GetHashCode
        Return (obj.InputFileType << 16 + obj.OutputFileType)
    End Function

    ''' <summary>
    ''' Makes Distinct treat OCR engine infos as duplicates when their EngineName strings are equal.
    ''' </summary>
    Private Class OCREngineComparer
        Implements Generic.IEqualityComparer(Of IOcrEngineInfo)

        Public Function Equals(x As IOcrEngineInfo, y As IOcrEngineInfo) As Boolean Implements IEqualityComparer(Of IOcrEngineInfo).Equals
            ' The null-conditional operator lets a Nothing info be compared without an exception.
            Return (x?.EngineName = y?.EngineName)
        End Function

        Public Function GetHashCode(obj As IOcrEngineInfo) As Integer Implements IEqualityComparer(Of IOcrEngineInfo).GetHashCode
            Return obj.EngineName.GetHashCode()
        End Function
    End Class


    Private Shared _bDisableOCRFeature As Boolean = False

    Public Shared Property [DisableOCRFeature] As Boolean
        Get
            ' A 64-bit process always reports the feature as disabled, whatever value was set.
            Return _bDisableOCRFeature OrElse Environment.Is64BitProcess
        End Get
        Set(value As Boolean)
            _bDisableOCRFeature = value
        End Set
    End Property

    Private Const __OCRENGINES_ASSEMBLY_PATTERN__ As String = "Selvolio.OCR.*.dll"

    ''' <summary>
    ''' Created once by _initOcrCompContainer and shared by every OCR lookup.
    ''' </summary>
    Private Shared _OcrCompositionContainer As CompositionContainer

    ''' <summary>
    ''' Builds the MEF container on first use. Later calls do nothing, so a change to
    ''' DisableOCRFeature after that has no effect on it.
    ''' </summary>
    Private Shared Sub _initOcrCompContainer()

        If _OcrCompositionContainer Is Nothing Then

            Dim directories = {RARuntime.Instance.RAAddBackSlash(AppDomain.CurrentDomain.BaseDirectory),
                               RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sNETProgramDir)}

            Dim logger As New System.Text.StringBuilder

            logger.AppendLine("OCR-Files found:")

            ' Starts empty, so when OCR is disabled the container gets an empty catalog and
            ' exports no engines.
            Dim asarray() As Assembly = (New List(Of Assembly)).ToArray()

            If DisableOCRFeature Then
                logger.AppendLine("Kein OCR Feature erwünscht bzw. bei 64-Bit Prozessen")
            Else
                ' The logging inside Select runs while ToArray forces the enumeration, so the log
                ' lists each file before it is traced.
                asarray = directories.Distinct(StringComparer.OrdinalIgnoreCase).
                                  SelectMany(Function(dir As String) Directory.GetFiles(dir, __OCRENGINES_ASSEMBLY_PATTERN__)).
                                  Select(Function(item As String)
                                             logger.AppendLine("* " & Path.GetFileName(item))
                                             Return Reflection.Assembly.LoadFrom(item)
                                         End Function).ToArray()
            End If

            clsDebug.Trace("_initOcrCompContainer", logger.ToString)

            _OcrCompositionContainer = New CompositionContainer(New AggregateCatalog(asarray.Select(Function(asm As Assembly) New AssemblyCatalog(asm))))
        End If

    End Sub


    ''' <summary>
    ''' Filled by the first GetAvailableOcrEnigneInfos call and returned unchanged afterwards.
    ''' </summary>
    Private Shared _AvailableOcrEnigneNames As IEnumerable(Of IOcrEngineInfo)

    ''' <summary>
    ''' Return a List of available "FullyQualifiedName" 
    ''' </summary>
    ''' <param name="readyToUseOnly">When True filters all engines where Licence was expired</param>
    Public Shared Function GetAvailableOcrEnigneInfos(Optional readyToUseOnly As Boolean = True) As IEnumerable(Of IOcrEngineInfo)

        ' The filter applies only on the first call. Later calls return that cached list whatever
        ' readyToUseOnly they pass.
        If _AvailableOcrEnigneNames Is Nothing Then

            _initOcrCompContainer()

            Dim engineObjs = _OcrCompositionContainer.
                GetExports(Of IOCR)()

            If readyToUseOnly Then
                ' Reading Value instantiates each exported engine so that its Status can be
                ' checked.
                engineObjs = engineObjs.Where(Function(engine As Lazy(Of IOCR)) engine.Value.Status)
            End If

            ' Duplicate engine names collapse to the first info. ToArray fixes the result, so the
            ' exports are not evaluated again.
            _AvailableOcrEnigneNames = engineObjs.Select(Function(item) item.Value.EngineInfo).
                    Distinct(New OCREngineComparer()).ToArray
        End If

        ' Runs on every call and writes each cached engine's name and status to the trace.
        clsDebug.Trace("GetAvailableOcrEnigneInfos", "{" & String.Join(", ", _AvailableOcrEnigneNames.Select(Function(item) $"{{{item.EngineName}, {item.Status}}}")) & "}")

        Return _AvailableOcrEnigneNames
    End Function


    Private Shared _DefaultOCREngineName As String = Nothing

    Public Shared ReadOnly Property [DefaultOCREngineName] As String
        Get
            ' Computed once. An empty result is cached as well, because only Nothing triggers a
            ' new computation.
            If _DefaultOCREngineName Is Nothing Then

                ' default default value (append only as required)
                Dim [default] As String = String.Empty

                ' Engines are visited in list order, and the first one that matches any of the
                ' three checks wins. For example, with [PDFTron…, Abbyy…] the PDFTron engine is
                ' chosen.
                For Each item As IOcrEngineInfo In FileConverterFactory.GetAvailableOcrEnigneInfos(True)

                    ' 1. we try to take the best (according to current knowlege)
                    If item.EngineName.StartsWith("Abbyy") Then
                        [default] = item.EngineName : Exit For
                    End If

                    ' 2nd best: OmniPage, but only when it may be used on this workstation
                    If item.EngineName.StartsWith("OmniPage") AndAlso item.mayBeUsedOnAP Then
                        [default] = item.EngineName : Exit For
                    End If

                    ' PDFTron shall be the third one
                    If item.EngineName.StartsWith("PDFTron") Then
                        [default] = item.EngineName : Exit For
                    End If
                Next

                ' The configured setting takes precedence over the computed default. A blank or
                ' whitespace-only result falls back to that default on the next line.
                _DefaultOCREngineName = RMEnvironment.OcrSettingsProvider.GetSetting(Nothing, "DefaultOCREngineName", [default])
                If String.IsNullOrEmpty(_DefaultOCREngineName.RANoNothing().Trim) Then _DefaultOCREngineName = [default]

                clsDebug.Trace(NameOf([DefaultOCREngineName]), _DefaultOCREngineName)

            End If
            Return _DefaultOCREngineName
        End Get
    End Property

    ''' <summary>
    ''' Every call adds another handler, so this is meant to run once.
    ''' </summary>
    Friend Shared Sub AddAppDomainHandlers()
        AddHandler AppDomain.CurrentDomain.AssemblyResolve, AddressOf MyResolveEventHandler
    End Sub

    ''' <summary>
    ''' Resolves a missing assembly by loading its DLL from the program directory, or returns
    ''' Nothing so that the load fails as usual.
    ''' </summary>
    Private Shared Function MyResolveEventHandler(sender As Object, args As ResolveEventArgs) As [Assembly]
        Try
            Dim result As [Assembly] = Nothing
            ' Uses the simple name before the first comma, so "Foo.Bar, Version=…,
            ' Culture=neutral" becomes Foo.Bar.dll. A name without a comma makes Substring throw,
            ' which the Catch handles.
            Dim filePath As String = StringExtensions.CombinePath(RARuntime.Instance.RAPlatz.sNETProgramDir, args.Name.Substring(0, args.Name.IndexOf(",")) & ".dll")
            If Not String.IsNullOrEmpty(filePath) AndAlso IO.File.Exists(filePath) Then
                result = Reflection.Assembly.LoadFrom(filePath)
            End If
            If (result Is Nothing) Then
                clsDebug.Monitor(NameOf(MyResolveEventHandler), $"File not found: {args.Name}")
            Else
                clsDebug.Monitor(NameOf(MyResolveEventHandler), $"file to load: {args.Name}")
            End If
            Return result
        Catch ex As Exception
            clsDebug.Monitor(NameOf(MyResolveEventHandler), $"exception: {args.Name}")
            Helper.ErrorMessage(ex, True)

        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the engine whose EngineName equals sName only when it may be used on this
    ''' workstation and its Status is True; otherwise it returns Nothing.
    ''' </summary>
    Friend Shared Function CreateOCREngine(sName As String) As galvolin.common.out.IOCR

        clsDebug.Trace(NameOf(CreateOCREngine), sName)

        If String.IsNullOrWhiteSpace(sName) Then Throw New ArgumentException("Parameter ist NULL oder Leer", NameOf(sName))

        _initOcrCompContainer()

        ' Queries the container directly instead of the cached engine list, so the readyToUseOnly
        ' filter does not apply. Engines are instantiated in order until a name matches.
        Dim x = _OcrCompositionContainer.GetExports(Of galvolin.common.out.IOCR)().
                     FirstOrDefault(Function(item As Lazy(Of IOCR)) item.Value.EngineName = sName)

        If (x IsNot Nothing) Then
            _OcrCompositionContainer.ReleaseExport(Of IOCR)(x)
            ' A diagnostic message box appears only when the RADat(_AND_) value contains the
            ' "#40389" marker.
            If RARuntime.Instance.RADat(RAGlobalDat._AND_).Contains("#40389") Then Windows.Forms.MessageBox.Show($"{x.Value.EngineName}, Status: {x.Value.Status}, MayBeUsed: {x.Value.EngineInfo.mayBeUsedOnAP} ")
            If (Not x.Value.EngineInfo.mayBeUsedOnAP) OrElse (Not x.Value.Status) Then
                clsDebug.Trace(NameOf(CreateOCREngine), $"{x.Value.EngineName}, Status: {x.Value.Status}, MayBeUsed: {x.Value.EngineInfo.mayBeUsedOnAP} ")

                Return Nothing
            Else
                clsDebug.Trace(NameOf(CreateOCREngine), x.Value.EngineName)
                Return x.Value
            End If
        Else
            ' Also reached when OCR is disabled, because the container then has no exports.
            clsDebug.Trace(NameOf(CreateOCREngine), "<empty>")
            Return Nothing
        End If
    End Function

End Class
