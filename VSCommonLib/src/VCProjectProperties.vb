Imports System.IO
Imports System.Globalization
Imports VCProjectEngine = Microsoft.VisualStudio.VCProjectEngine
Imports Microsoft.VisualStudio.VCProjectEngine
Imports Microsoft.VisualStudio.CommandBars


''' <summary>
''' Collects the include directories and defines of one VC configuration and its property sheets,
''' and writes them as a QAC or Lint personality file. Most settings are Shared, so one
''' configuration is handled at a time.
''' </summary>
Public Class VCProjectProperties

    ''' <summary>
    ''' Include and define lists are split on both ',' and ';'.
    ''' </summary>
    Private delimStr As String = ",;"
    ''' <summary>
    ''' Only ever set to True, by GetDefines. Once any define list on this instance has held _DEBUG,
    ''' later GetPredefinedMacros calls add no _DEBUG.
    ''' </summary>
    Dim isDbgmacro As Boolean
    ''' <summary>
    ''' Shared. Every instance, and the Shared methods GetPlatformName, GetConfigMacros and
    ''' GetOutputVCProject, use the configuration passed to the most recent constructor.
    ''' </summary>
    Shared cfg As VCProjectEngine.VCConfiguration
    Dim projVCProjectDirectory As String
    Public Shared projVCName As String
    Public platformVCName As String 'win32 or ARM or MIPS or SH4 or X86
    Private addIncDirPrj As ArrayList 'add Include Diectories of all projects
    Private defines As ArrayList
    Private addIncludes As ArrayList
    Private addInclSP As ArrayList
    ''' <summary>
    ''' Shared. "none" in any case means no tool include directories. Written by the constructor,
    ''' GetIncludeFullList and GetIncludeDirProject.
    ''' </summary>
    Public Shared sysIncludeDir As String = ""
    Public Shared tab As String 'value for option -tab
    Public Shared pretok As Boolean 'use preprocessor tokens
    Public Shared usrAnlPers As Boolean 'create VS personality file
    Public Shared indent As String 'value for option -indentlvl
    Public Shared anlAddOptFileName As String 'path to the file with additional options which could be added
    Public Shared product As String 'QAC or Lint
    Public Shared qaDestPath As String 'destination path of the projetc
    Public Shared qaPrjName As String  'name or project for option -projectname

    ''' <summary>
    ''' Temporarily holds a property sheet's settings while GetPropertySheetSettings runs.
    ''' </summary>
    Public compilerTool As CompilerToolOptions

    ''' <summary>
    ''' Each prefix ends in a space, so "-i " cannot match a line starting "-include ", and "-si "
    ''' cannot match "-systeminclude ". An option followed by a tab, or by a path with no space, is
    ''' left unchanged.
    ''' </summary>
    Private Shared optList() As String = {"-i ", "-include ", "-cmaf ", "-crossmoduleanalysisfile ", "-si ", _
            "-systeminclude ", "-q ", "-quiet ", "-fi ", "-forceinclude ", "-lf ", "-layoutfile ", "-via ", "-file "}
    Private Shared ppfList() As String = {"-ppf", "-ppfilename"}
    Private Shared pplList() As String = {"-ppl", "-pplist"}
    ''' <summary>
    ''' Set by setPPFlags when the user's options already contain these options; reset for each
    ''' personality file.
    ''' </summary>
    Private Shared ppfFlag As Boolean
    Private Shared pplFlag As Boolean

    ''' <summary>
    ''' Fields that a tool type does not provide keep GetCompilerTool's defaults.
    ''' </summary>
    Structure CompilerToolOptions
        Friend AdditionalIncludeDirectories As String
        Friend AdditionalOptions As String
        Friend BasicRuntimeChecks As Boolean
        Friend DefaultCharIsUnsigned As Boolean
        Friend Detect64BitPortabilityProblems As Boolean
        Friend EnableEnhancedInstructionSet As String
        Friend OmitDefaultLibName As Boolean
        Friend PrecompiledHeaderThrough As String
        Friend PreprocessorDefinitions As String
        Friend SmallerTypeCheck As Boolean
        Friend RuntimeLibrary As String
        Friend RuntimeTypeInfo As Boolean
        Friend UsePrecompiledHeader As Integer
        Friend FullIncludePath As String
    End Structure

    'class constructor inizialization
    Public Sub New(ByVal platformPrj As VCProjectEngine.IVCCollection, ByVal vccfg As VCProjectEngine.VCConfiguration, _
        ByVal prjDir As String, ByVal prjName As String, ByVal systemIncludes As String, _
        ByVal tabStr As String, ByVal pretokStr As Boolean, ByVal usrAnlFileStr As Boolean, _
        ByVal idtStr As String, ByVal anlAddOptFileNameStr As String, ByVal destPath As String, _
        ByVal qaprjNameStr As String, ByVal prod As String)


        ' cfg has to be assigned before GetCompilerTool and GetPlatformName, which read the shared
        ' field rather than a parameter.
        cfg = vccfg
        projVCProjectDirectory = prjDir
        projVCName = prjName
        compilerTool = GetCompilerTool()
        platformVCName = GetPlatformName()
        sysIncludeDir = systemIncludes
        tab = tabStr
        pretok = pretokStr
        usrAnlPers = usrAnlFileStr
        indent = idtStr
        anlAddOptFileName = anlAddOptFileNameStr
        qaDestPath = destPath
        qaPrjName = qaprjNameStr
        product = prod

    End Sub

    ' contructor used for getting property sheet settings
    Public Sub New(ByVal vccfg As VCProjectEngine.VCConfiguration)
        ' This also replaces the shared cfg for every existing instance. projVCProjectDirectory
        ' stays Nothing here, so methods that change to the project directory need an instance
        ' built with the other constructor.
        cfg = vccfg
        compilerTool = GetCompilerTool()
    End Sub

    Public Shared Function GetCompilerTool(Optional ByVal propSheet As VCProjectEngine.VCPropertySheet = Nothing) As CompilerToolOptions

        Dim optionscl As New CompilerToolOptions
        'default options to create not empty pers file
        optionscl.AdditionalIncludeDirectories = ""
        optionscl.AdditionalOptions = ""
        optionscl.PreprocessorDefinitions = ""
        optionscl.DefaultCharIsUnsigned = False
        optionscl.RuntimeTypeInfo = False
        optionscl.RuntimeLibrary = ""
        optionscl.BasicRuntimeChecks = False
        optionscl.SmallerTypeCheck = False
        optionscl.Detect64BitPortabilityProblems = False
        optionscl.OmitDefaultLibName = False
        optionscl.EnableEnhancedInstructionSet = ""
        optionscl.UsePrecompiledHeader = pchOption.pchNone
        optionscl.PrecompiledHeaderThrough = ""
        optionscl.FullIncludePath = ""
        Try
            Dim CustomTools As VCProjectEngine.IVCCollection = Nothing
            Dim CCLTool As Object = Nothing
            Dim propSh As VCProjectEngine.IVCCollection = Nothing
            If propSheet Is Nothing Then
                CustomTools = cfg.Tools
                CCLTool = CustomTools.Item("VCCLCompilerTool")
            Else
                propSh = propSheet.Tools
                CCLTool = propSh.Item("VCCLCompilerTool")
            End If
            ' Dispatch is on the COM type name because each platform exposes its own tool class.
            ' An unlisted name falls through, and the defaults above are returned.
            Dim name As String = TypeName(CCLTool)
            Select Case name
                Case "VCCLCompilerTool"
                    Dim toolCL As VCProjectEngine.VCCLCompilerTool = CCLTool

                    optionscl.AdditionalIncludeDirectories = toolCL.AdditionalIncludeDirectories
                    optionscl.AdditionalOptions = toolCL.AdditionalOptions
                    optionscl.PreprocessorDefinitions = toolCL.PreprocessorDefinitions
                    optionscl.DefaultCharIsUnsigned = toolCL.DefaultCharIsUnsigned
                    optionscl.RuntimeTypeInfo = toolCL.RuntimeTypeInfo
                    optionscl.RuntimeLibrary = toolCL.RuntimeLibrary.ToString()
                    optionscl.BasicRuntimeChecks = toolCL.BasicRuntimeChecks
                    optionscl.SmallerTypeCheck = toolCL.SmallerTypeCheck
                    optionscl.Detect64BitPortabilityProblems = toolCL.Detect64BitPortabilityProblems
                    optionscl.OmitDefaultLibName = toolCL.OmitDefaultLibName
                    optionscl.EnableEnhancedInstructionSet = toolCL.EnableEnhancedInstructionSet
                    optionscl.UsePrecompiledHeader = toolCL.UsePrecompiledHeader
                    optionscl.PrecompiledHeaderThrough = toolCL.PrecompiledHeaderThrough
                    optionscl.FullIncludePath = toolCL.FullIncludePath

                ' The WCE tool types copy only nine fields. The runtime-check, portability,
                ' default-lib and instruction-set fields keep the defaults set above.
                Case "VCCLWCEARMCompilerTool"
                    Dim toolCLWCE As VCProjectWCEPlatformLibrary.VCCLWCEARMCompilerTool = CCLTool
                    optionscl.AdditionalIncludeDirectories = toolCLWCE.AdditionalIncludeDirectories
                    optionscl.AdditionalOptions = toolCLWCE.AdditionalOptions
                    optionscl.PreprocessorDefinitions = toolCLWCE.PreprocessorDefinitions
                    optionscl.DefaultCharIsUnsigned = toolCLWCE.DefaultCharIsUnsigned
                    optionscl.RuntimeTypeInfo = toolCLWCE.RuntimeTypeInfo
                    optionscl.RuntimeLibrary = toolCLWCE.RuntimeLibrary.ToString()
                    optionscl.UsePrecompiledHeader = toolCLWCE.UsePrecompiledHeader
                    optionscl.PrecompiledHeaderThrough = toolCLWCE.PrecompiledHeaderThrough
                    optionscl.FullIncludePath = toolCLWCE.FullIncludePath

                Case "VCCLWCEMIPSCompilerTool"
                    Dim toolCLWCE As VCProjectWCEPlatformLibrary.VCCLWCEMIPSCompilerTool = CCLTool
                    optionscl.AdditionalIncludeDirectories = toolCLWCE.AdditionalIncludeDirectories
                    optionscl.AdditionalOptions = toolCLWCE.AdditionalOptions
                    optionscl.PreprocessorDefinitions = toolCLWCE.PreprocessorDefinitions
                    optionscl.DefaultCharIsUnsigned = toolCLWCE.DefaultCharIsUnsigned
                    optionscl.RuntimeTypeInfo = toolCLWCE.RuntimeTypeInfo
                    optionscl.RuntimeLibrary = toolCLWCE.RuntimeLibrary.ToString()
                    optionscl.UsePrecompiledHeader = toolCLWCE.UsePrecompiledHeader
                    optionscl.PrecompiledHeaderThrough = toolCLWCE.PrecompiledHeaderThrough
                    optionscl.FullIncludePath = toolCLWCE.FullIncludePath

                Case "VCCLWCESHCompilerTool"
                    Dim toolCLWCE As VCProjectWCEPlatformLibrary.VCCLWCESHCompilerTool = CCLTool
                    optionscl.AdditionalIncludeDirectories = toolCLWCE.AdditionalIncludeDirectories
                    optionscl.AdditionalOptions = toolCLWCE.AdditionalOptions
                    optionscl.PreprocessorDefinitions = toolCLWCE.PreprocessorDefinitions
                    optionscl.DefaultCharIsUnsigned = toolCLWCE.DefaultCharIsUnsigned
                    optionscl.RuntimeTypeInfo = toolCLWCE.RuntimeTypeInfo
                    optionscl.RuntimeLibrary = toolCLWCE.RuntimeLibrary.ToString()
                    optionscl.UsePrecompiledHeader = toolCLWCE.UsePrecompiledHeader
                    optionscl.PrecompiledHeaderThrough = toolCLWCE.PrecompiledHeaderThrough
                    optionscl.FullIncludePath = toolCLWCE.FullIncludePath

                Case "VCCLWCEX86CompilerTool"
                    Dim toolCLWCE As VCProjectWCEPlatformLibrary.VCCLWCEX86CompilerTool = CCLTool
                    optionscl.AdditionalIncludeDirectories = toolCLWCE.AdditionalIncludeDirectories
                    optionscl.AdditionalOptions = toolCLWCE.AdditionalOptions
                    optionscl.PreprocessorDefinitions = toolCLWCE.PreprocessorDefinitions
                    optionscl.DefaultCharIsUnsigned = toolCLWCE.DefaultCharIsUnsigned
                    optionscl.RuntimeTypeInfo = toolCLWCE.RuntimeTypeInfo
                    optionscl.RuntimeLibrary = toolCLWCE.RuntimeLibrary.ToString()
                    optionscl.UsePrecompiledHeader = toolCLWCE.UsePrecompiledHeader
                    optionscl.PrecompiledHeaderThrough = toolCLWCE.PrecompiledHeaderThrough
                    optionscl.FullIncludePath = toolCLWCE.FullIncludePath
                    'another shim tool
                Case "VCCLCompilerToolShim"
                    Dim toolCL As VCProjectEngine.VCCLCompilerTool = CCLTool

                    optionscl.AdditionalIncludeDirectories = toolCL.AdditionalIncludeDirectories
                    optionscl.AdditionalOptions = toolCL.AdditionalOptions
                    optionscl.PreprocessorDefinitions = toolCL.PreprocessorDefinitions
                    optionscl.DefaultCharIsUnsigned = toolCL.DefaultCharIsUnsigned
                    optionscl.RuntimeTypeInfo = toolCL.RuntimeTypeInfo
                    optionscl.RuntimeLibrary = toolCL.RuntimeLibrary.ToString()
                    optionscl.BasicRuntimeChecks = toolCL.BasicRuntimeChecks
                    optionscl.SmallerTypeCheck = toolCL.SmallerTypeCheck
                    optionscl.Detect64BitPortabilityProblems = toolCL.Detect64BitPortabilityProblems
                    optionscl.OmitDefaultLibName = toolCL.OmitDefaultLibName
                    optionscl.EnableEnhancedInstructionSet = toolCL.EnableEnhancedInstructionSet
                    optionscl.UsePrecompiledHeader = toolCL.UsePrecompiledHeader
                    optionscl.PrecompiledHeaderThrough = toolCL.PrecompiledHeaderThrough
                    optionscl.FullIncludePath = toolCL.FullIncludePath
                    'another shim tool
                Case "VCCLWCEARMCompilerToolShim"
                    Dim toolCLWCE As VCProjectWCEPlatformLibrary.VCCLWCEARMCompilerTool = CCLTool
                    optionscl.AdditionalIncludeDirectories = toolCLWCE.AdditionalIncludeDirectories
                    optionscl.AdditionalOptions = toolCLWCE.AdditionalOptions
                    optionscl.PreprocessorDefinitions = toolCLWCE.PreprocessorDefinitions
                    optionscl.DefaultCharIsUnsigned = toolCLWCE.DefaultCharIsUnsigned
                    optionscl.RuntimeTypeInfo = toolCLWCE.RuntimeTypeInfo
                    optionscl.RuntimeLibrary = toolCLWCE.RuntimeLibrary.ToString()
                    optionscl.UsePrecompiledHeader = toolCLWCE.UsePrecompiledHeader
                    optionscl.PrecompiledHeaderThrough = toolCLWCE.PrecompiledHeaderThrough
                    optionscl.FullIncludePath = toolCLWCE.FullIncludePath
                    'another shim tool
                Case "VCCLWCEMIPSCompilerToolShim"
                    Dim toolCLWCE As VCProjectWCEPlatformLibrary.VCCLWCEMIPSCompilerTool = CCLTool
                    optionscl.AdditionalIncludeDirectories = toolCLWCE.AdditionalIncludeDirectories
                    optionscl.AdditionalOptions = toolCLWCE.AdditionalOptions
                    optionscl.PreprocessorDefinitions = toolCLWCE.PreprocessorDefinitions
                    optionscl.DefaultCharIsUnsigned = toolCLWCE.DefaultCharIsUnsigned
                    optionscl.RuntimeTypeInfo = toolCLWCE.RuntimeTypeInfo
                    optionscl.RuntimeLibrary = toolCLWCE.RuntimeLibrary.ToString()
                    optionscl.UsePrecompiledHeader = toolCLWCE.UsePrecompiledHeader
                    optionscl.PrecompiledHeaderThrough = toolCLWCE.PrecompiledHeaderThrough
                    optionscl.FullIncludePath = toolCLWCE.FullIncludePath
                    'another shim tool
                Case "VCCLWCESHCompilerToolShim"
                    Dim toolCLWCE As VCProjectWCEPlatformLibrary.VCCLWCESHCompilerTool = CCLTool
                    optionscl.AdditionalIncludeDirectories = toolCLWCE.AdditionalIncludeDirectories
                    optionscl.AdditionalOptions = toolCLWCE.AdditionalOptions
                    optionscl.PreprocessorDefinitions = toolCLWCE.PreprocessorDefinitions
                    optionscl.DefaultCharIsUnsigned = toolCLWCE.DefaultCharIsUnsigned
                    optionscl.RuntimeTypeInfo = toolCLWCE.RuntimeTypeInfo
                    optionscl.RuntimeLibrary = toolCLWCE.RuntimeLibrary.ToString()
                    optionscl.UsePrecompiledHeader = toolCLWCE.UsePrecompiledHeader
                    optionscl.PrecompiledHeaderThrough = toolCLWCE.PrecompiledHeaderThrough
                    optionscl.FullIncludePath = toolCLWCE.FullIncludePath
                    'another shim tool
                Case "VCCLWCEX86CompilerToolShim"
                    Dim toolCLWCE As VCProjectWCEPlatformLibrary.VCCLWCEX86CompilerTool = CCLTool
                    optionscl.AdditionalIncludeDirectories = toolCLWCE.AdditionalIncludeDirectories
                    optionscl.AdditionalOptions = toolCLWCE.AdditionalOptions
                    optionscl.PreprocessorDefinitions = toolCLWCE.PreprocessorDefinitions
                    optionscl.DefaultCharIsUnsigned = toolCLWCE.DefaultCharIsUnsigned
                    optionscl.RuntimeTypeInfo = toolCLWCE.RuntimeTypeInfo
                    optionscl.RuntimeLibrary = toolCLWCE.RuntimeLibrary.ToString()
                    optionscl.UsePrecompiledHeader = toolCLWCE.UsePrecompiledHeader
                    optionscl.PrecompiledHeaderThrough = toolCLWCE.PrecompiledHeaderThrough
                    optionscl.FullIncludePath = toolCLWCE.FullIncludePath

            End Select

        Catch ex As Exception
            ' On any failure the defaults built above are returned instead of an exception.
            LogFile.WriteLog("GetCompileAs: " + ex.ToString())

        End Try
        Return optionscl

    End Function
    'extract additional options from option options which start from qaOption
    Public Function ExtractAdditionalOptions(ByVal options As String, ByVal qaOption As String) As ArrayList

        ' Collects the values of qaOption from the options string, plus that option from every
        ' file named by "-@". Each file is read line by line through a recursive call, and
        ' relative file names resolve against the process current directory. The final ReadLine
        ' gives Nothing, which yields an empty list. A missing file, like other errors, returns
        ' what was collected so far.
        Dim valArr As New ArrayList
        Dim lineOpt As String
        Dim optTokenizer As Tokenizer
        Dim addVal() As String
        Dim valAt() As String
        Try
            If (Not String.IsNullOrEmpty(options)) Then
                optTokenizer = New Tokenizer(options)
                addVal = optTokenizer.Values(qaOption)
                valAt = optTokenizer.Values("-@")
                For i As Integer = 0 To addVal.Length - 1
                    valArr.Add(addVal(i))
                Next
                For i As Integer = 0 To valAt.Length - 1
                    LogFile.WriteLog(Path.GetFullPath(valAt(i)))
                    Dim stream As New StreamReader(Path.GetFullPath(valAt(i)))
                    Do
                        lineOpt = stream.ReadLine()
                        Dim innerVal As ArrayList = ExtractAdditionalOptions(lineOpt, qaOption)
                        If Not innerVal Is Nothing Then
                            valArr.AddRange(innerVal)
                        End If
                    Loop While (Not lineOpt Is Nothing)
                    stream.Close()
                Next
            End If

        Catch ex As FileNotFoundException
            LogFile.WriteLog("No options will be added from this file: " + options)
            LogFile.WriteLog(ex.ToString())

        Catch ex As Exception
            LogFile.WriteLog(ex.ToString())
        End Try
        LogFile.WriteLog("Additional Options from command line: " + options + " " + qaOption)
        Return valArr

    End Function
    ''' <summary>
    ''' Builds the include list from the compiler's FullIncludePath. Each entry is macro-expanded,
    ''' stripped of surrounding ' and " characters and of trailing backslashes, made absolute and
    ''' lower-cased, so it compares equal to entries from GetIncludeDir: "C:\Inc\" becomes "c:\inc",
    ''' while "\\server\share\inc" keeps its leading backslashes. Directories that VsUtills
    ''' reports as excluded are dropped.
    ''' </summary>
    Private Function GetIncludeFullList(ByVal vcproj As VCProjectEngine.VCProject) As ArrayList
        Dim incStrD As String
        Dim incList As New ArrayList
        incStrD = ""
        If Not String.IsNullOrEmpty(compilerTool.FullIncludePath) Then
            incStrD = compilerTool.FullIncludePath
        End If

        'remove this simbols from directories path
        Dim trimSymbols As String = "" & ChrW(39) & ChrW(92) & ChrW(34)
        Dim exludeList As New ArrayList
        ' Also fills exludeList, which IsExcludedDir checks below, and overwrites the shared
        ' sysIncludeDir.
        sysIncludeDir = VsUtills.GetIncludeDirProject(vcproj, cfg.Name, exludeList)

        If (Not String.IsNullOrEmpty(incStrD)) Then

            'create include list from include option of compile as makefile

            Dim arrIncludeD As String() = incStrD.Split(delimStr.ToCharArray())

            For i As Integer = 0 To arrIncludeD.Length - 1
                LogFile.WriteLog("Includes : -i " + arrIncludeD(i))
                'replace the marco first
                arrIncludeD(i) = cfg.Evaluate(arrIncludeD(i).Trim())
                'also for merged file compiled as c or c++
                arrIncludeD(i) = arrIncludeD(i).TrimStart(ChrW(39), ChrW(34)).TrimEnd(trimSymbols.ToCharArray())

                If Not String.IsNullOrEmpty(arrIncludeD(i)) Then
                    Dim oneIncludeD As String = Path.GetFullPath(arrIncludeD(i)).ToLower(CultureInfo.InvariantCulture)
                    'no need for excluding directories 
                    If Not VsUtills.IsExcludedDir(arrIncludeD(i), exludeList, cfg) Then
                        incList.Add(oneIncludeD)
                        LogFile.WriteLog("Includes : --i " + oneIncludeD)
                    End If
                End If
            Next
        End If
        Return incList
    End Function
    ''' <summary>
    ''' Order of the result: -i values from AdditionalOptions and "-@" files, then
    ''' AdditionalIncludeDirectories when sysIncludeDir is set, then the precompiled-header
    ''' directory, then the project directory. Returns Nothing on any failure. The propSheet
    ''' argument is only logged.
    ''' </summary>
    Public Function GetIncludeDir(Optional ByVal propSheet As VCProjectEngine.VCPropertySheet = Nothing) As ArrayList

        Dim incDir As New ArrayList
        Dim arrInclude() As String
        Dim preHead As String
        preHead = ""
        Try
            If (Not propSheet Is Nothing) Then
                LogFile.WriteLog("GetIncludeDir with prop sheet: " + propSheet.Name)
            End If
            ' Relative include paths and "-@" file names below resolve against the process current
            ' directory.
            Directory.SetCurrentDirectory(projVCProjectDirectory)
            
            'get options from compile as
            'IncludeDir
            Dim incStr As String = ""
            If (Not String.IsNullOrEmpty(compilerTool.AdditionalIncludeDirectories)) Then
                incStr = compilerTool.AdditionalIncludeDirectories
            End If
            Dim incListOpt As ArrayList
            incListOpt = ExtractAdditionalOptions(compilerTool.AdditionalOptions.ToString(), "-i")
            'remove this simbols from directories path
            Dim trimSymbols As String = "" & ChrW(39) & ChrW(92) & ChrW(34)

            arrInclude = Nothing

            If (Not String.IsNullOrEmpty(sysIncludeDir)) Then

                'create include list from include option of compile as makefile

                arrInclude = incStr.Split(delimStr.ToCharArray())

                For i As Integer = 0 To arrInclude.Length - 1
                    If Not String.IsNullOrEmpty(arrInclude(i)) Then
                        incListOpt.Add(arrInclude(i))
                    End If
                Next

            End If
            ' user directories come first
            If (incListOpt.Count > 0) Then
                ' get the array with the additional include directories from options user or project
                For i As Integer = 0 To incListOpt.Count - 1
                    incListOpt(i) = cfg.Evaluate(incListOpt(i).ToString().Trim())
                    'also for merged file compiled as c or c++
                    incListOpt(i) = CType(incListOpt(i), String).TrimStart(ChrW(39), ChrW(34)).TrimEnd(trimSymbols.ToCharArray())
                    If Not String.IsNullOrEmpty(incListOpt(i)) Then
                        incListOpt(i) = Path.GetFullPath(incListOpt(i).ToString()).ToLower(CultureInfo.InvariantCulture)
                    End If
                    ' add the evaluated directories to list if are not present in the Includes directories array
                    If Not incDir.Contains(incListOpt(i)) Then
                        If Not String.IsNullOrEmpty(incListOpt(i)) Then

                            incDir.Add(incListOpt(i))

                        End If
                    End If
                Next
            End If

            'Get Precompiled Header directory
            preHead = VsUtills.GetPrecompiledHeader(cfg, projVCProjectDirectory)
            If (Not String.IsNullOrEmpty(preHead) AndAlso (incDir.IndexOf(preHead) < 0)) Then
                incDir.Add(preHead)
            End If

            ' add Project Directory to the array of Include directories
            Dim prjDirTmp As String = projVCProjectDirectory.TrimEnd("\")
            ' if the project dir is not already exist in the includes array add it
            If (Not String.IsNullOrEmpty(prjDirTmp) AndAlso (incDir.IndexOf(prjDirTmp) < 0)) Then

                ' The trailing backslash was removed above, so "C:\prj\" is stored as "C:\prj".
                incDir.Add(prjDirTmp)

            End If
        Catch ex As Exception
            LogFile.WriteLog(ex.ToString())
            Return Nothing
        End Try
        LogFile.WriteLog("Additional Includes Directories created.")
        For i As Integer = 0 To incDir.Count - 1
            LogFile.WriteLog("Include dir: " & incDir(i))
        Next

        Return incDir

    End Function
    ''' <summary>
    ''' Only makefile configurations yield entries; otherwise the list is empty. Only quotes are
    ''' trimmed, so a trailing backslash survives GetFullPath. An unset search path stays "" and
    ''' splits into one empty entry, which the emptiness check skips. Entries are not de-duplicated.
    ''' </summary>
    Public Function GetIncludeSearchPath() As ArrayList
        Dim incDir As New ArrayList
        Dim arrInclude() As String = Nothing
        Dim nmaketool As Object = Nothing
        Dim CustomTools As VCProjectEngine.IVCCollection = Nothing

        Try
            If VsUtills.isMakeUtility(cfg) Then
                'NMake tool
                CustomTools = cfg.Tools
                nmaketool = CustomTools.Item("VCNMakeTool")
                'get options
                Dim name As String = TypeName(nmaketool)
                Dim NMakeTmp As String = ""

                If name = "VCNMakeTool" Then
                    Dim toolNMake As VCProjectEngine.VCNMakeTool = nmaketool
                    If (toolNMake.IncludeSearchPath IsNot Nothing) Then
                        NMakeTmp = toolNMake.IncludeSearchPath
                    End If
                End If
                'remove this simbols from directories path
                Dim trimSymbolsIncl As String = "" & ChrW(39) & ChrW(34)

                ' if there is options for Preprocessor Definitions
                ' create list from includes controling the existance
                If NMakeTmp IsNot Nothing Then
                    ' get Preprocessor Definitions for NMake Tool: the include search paths available in IDE
                    arrInclude = NMakeTmp.Split(delimStr.ToCharArray())

                    ' get the array with the evaluated defines and control if is already inside the Includes array
                    For i As Integer = 0 To arrInclude.Length - 1
                        arrInclude(i) = cfg.Evaluate(arrInclude(i).Trim())
                        'also for merged file compiled as c or c++
                        arrInclude(i) = arrInclude(i).Trim(trimSymbolsIncl.ToCharArray())
                        If Not String.IsNullOrEmpty(arrInclude(i)) Then
                            ' get the full path
                            Dim tmpStr As String = Path.GetFullPath(arrInclude(i)).ToLower(CultureInfo.InvariantCulture)
                            
                            incDir.Add(tmpStr)

                        End If

                    Next
                End If
            End If
        Catch ex As Exception
            LogFile.WriteLog("GetIncludeSearchPath: " + ex.ToString())
        End Try

        Return incDir

    End Function
    'this function returns an array list with the include directories from project properties
    ' this dir are not in compile options, they are in project settings dialog
    Public Function GetIncludeDirProject(ByVal vcproj As VCProjectEngine.VCProject) As ArrayList
        ' Returns Nothing when no tool include directories are found, when sysIncludeDir is "none"
        ' in any case, or on error. Paths are made absolute but keep their case, which matches
        ' GetOutputVCProject's output for the comparison in CreateVSAnalyserPers.
        Dim arrInclude() As String = Nothing
        Dim inclList As New ArrayList

        Try
            If String.IsNullOrEmpty(sysIncludeDir) Then
                Dim excludeList As New ArrayList
                sysIncludeDir = VsUtills.GetIncludeDirProject(vcproj, cfg.Name, excludeList)
                If String.IsNullOrEmpty(sysIncludeDir) Then
                    LogFile.WriteLog("No tool includes")
                    Return Nothing
                Else
                    LogFile.WriteLog("Tool includes: " + sysIncludeDir)
                End If
            End If

            If sysIncludeDir.ToLowerInvariant.Equals("none") Then
                LogFile.WriteLog("Tool includes none")
                Return Nothing
            End If

            Directory.SetCurrentDirectory(projVCProjectDirectory)

            ' if there is options for include directories
            ' create list from includes without checking the existance (-no-stdinc option will not clear this option)
            'remove this simbols from directories path
            Dim trimSymbols As String = "" & ChrW(39) & ChrW(34)

            Dim i As Integer = 0
            'get the array with the additional include directories from options user or project
            arrInclude = sysIncludeDir.Split(delimStr.ToCharArray())
            For i = 0 To arrInclude.Length - 1
                ' An entry whose macro expansion itself contains ',' or ';' is skipped as a whole;
                ' a macro expanding to "a;b" adds nothing.
                Dim tmparr() As String = cfg.Evaluate(arrInclude(i).Trim()).Split(delimStr.ToCharArray())
                ' check the included directories for list is not necessary because
                ' it is done for the each propertysheet


                If tmparr.Length <= 1 Then
                    ' add the evaluated directories to list if are not present in the directory list array
                    arrInclude(i) = cfg.Evaluate(arrInclude(i).Trim())
                    arrInclude(i) = arrInclude(i).Trim(trimSymbols.ToCharArray())
                    If Not String.IsNullOrEmpty(arrInclude(i)) Then
                        inclList.Add(Path.GetFullPath(arrInclude(i)))
                    End If
                End If

            Next

        Catch ex As Exception
            LogFile.WriteLog(ex.ToString())
            Return Nothing
        End Try


        LogFile.WriteLog("Include directories for project created")
        For i As Integer = 0 To inclList.Count - 1
            LogFile.WriteLog("Include dir project: " & inclList(i))
        Next
        Return inclList

    End Function
    ' creates a definition of macro arraylist
    Public Function GetDefines(Optional ByVal propSheet As VCProjectEngine.VCPropertySheet = Nothing) As ArrayList
        'It's possible to have define in options qac/lint additional and in project propertiesDefines
        Dim macroarr() As String = Nothing         ' General macro for c,lint or qac options
        ' Order of the result: compiler PreprocessorDefinitions, MIDL defines, predefined macros,
        ' then NMake defines. Each later source skips values already taken from earlier ones,
        ' using a case-sensitive comparison. Returns Nothing on any failure.
        Dim macroarrMidl() As String = Nothing     ' define in MIDL''
        Dim defMidl As ArrayList = Nothing
        Dim DefListMake As ArrayList = Nothing
        Dim defList As New ArrayList
        'Get C/C++ Preprocessor definitions
        Try
            If propSheet Is Nothing Then
                ' properties from MIDL TOOL
                macroarrMidl = GetDefinesMidlTool()
            Else
                ' properties from MIDL TOOL
                macroarrMidl = GetDefinesMidlTool(propSheet)
                LogFile.WriteLog("GetDefines with prop sheet: " + propSheet.Name)
            End If
            'get options from compile as
            If Not compilerTool.PreprocessorDefinitions Is Nothing Then
                'string divided on pieces using deliminators to analyse
                macroarr = compilerTool.PreprocessorDefinitions.Split(delimStr.ToCharArray())
            End If
            'remove this simbols from define path
            Dim trimSymbolsDef As String = "" & ChrW(39) & ChrW(34) & ChrW(92)

            If (Not macroarr Is Nothing) Then
                ' get the array with the evaluated defines
                For i As Integer = 0 To macroarr.Length - 1
                    ' Quotes and backslashes are trimmed before evaluation, so "WIN32" in quotes
                    ' becomes WIN32.
                    macroarr(i) = macroarr(i).Trim(trimSymbolsDef.ToCharArray())
                    If Not String.IsNullOrEmpty(cfg.Evaluate(macroarr(i))) Then
                        defList.Add(cfg.Evaluate(macroarr(i)))
                    End If
                Next
            End If

            ' if there is definitions from MIDL TOOL
            ' add to the defines array if is already inside 
            If Not macroarrMidl Is Nothing Then
                ' get the array with the evaluated defines and control if is already inside the defines array
                For i As Integer = 0 To macroarrMidl.Length - 1
                    ' if is already in the array not adding it
                    If (Array.IndexOf(macroarr, macroarrMidl(i)) < 0) And (Not String.IsNullOrEmpty(macroarrMidl(i))) Then
                        defList.Add(macroarrMidl(i))
                    End If
                Next
            End If

            ' added psudo defines if compiling as c or c++
            ' to be seen even for the c file from the cpp porject
            ' getting predefined macros
            If (Not defList Is Nothing) Then
                ' This loop sets isDbgmacro, which GetPredefinedMacros (called next) reads so it
                ' does not add _DEBUG a second time, so the loop must stay ahead of that call. The
                ' test ignores case, so "_debug" counts, but it only matches the bare name:
                ' "_DEBUG=1" does not count.
                For i As Integer = 0 To defList.Count - 1
                    defList(i) = cfg.Evaluate(defList(i).ToString())
                    'control if is a _debug macro
                    If defList(i).ToString.ToUpperInvariant = "_DEBUG" Then
                        isDbgmacro = True
                        Exit For
                    End If
                Next

            End If
            Dim vsdefines As ArrayList = Nothing

            vsdefines = GetPredefinedMacros()
            For i As Integer = 0 To vsdefines.Count - 1
                If ((defList.IndexOf(vsdefines(i)) < 0) And (Not String.IsNullOrEmpty(vsdefines(i)))) Then
                    defList.Add(vsdefines(i))
                End If
            Next
            ' add definitions read from NMAKE tool Preprocessor Definitions
            DefListMake = GetDefinesMake()
            For i As Integer = 0 To DefListMake.Count - 1
                ' controls if define has been already added to the Defines array
                If ((defList.IndexOf(DefListMake(i)) < 0) And (Not String.IsNullOrEmpty(DefListMake(i)))) Then
                    defList.Add(DefListMake(i))
                End If
            Next
        Catch ex As Exception
            LogFile.WriteLog("GetDefines: " + ex.ToString())
            Return Nothing
        End Try
        LogFile.WriteLog("GetDefines: Defines created")
        For i As Integer = 0 To defList.Count - 1
            LogFile.WriteLog("Defines: " & defList(i))
        Next
        Return defList
    End Function
    ''' <summary>
    ''' Parses NMake PreprocessorDefinitions the same way GetIncludeSearchPath parses the search
    ''' path. The list is empty for non-makefile configurations and when reading fails before the
    ''' split.
    ''' </summary>
    Public Function GetDefinesMake() As ArrayList
        Dim definesMACROlist As New ArrayList
        Dim macroarr() As String = Nothing
        Dim nmaketool As Object = Nothing
        Dim CustomTools As VCProjectEngine.IVCCollection = Nothing

        Try
            If VsUtills.isMakeUtility(cfg) Then
                'NMake tool
                CustomTools = cfg.Tools
                nmaketool = CustomTools.Item("VCNMakeTool")
                'get options
                Dim name As String = TypeName(nmaketool)
                Dim NMakeTmp As String = ""

                If name = "VCNMakeTool" Then
                    Dim toolNMake As VCProjectEngine.VCNMakeTool = nmaketool
                    If (toolNMake.PreprocessorDefinitions IsNot Nothing) Then
                        NMakeTmp = toolNMake.PreprocessorDefinitions
                    End If
                End If
                
                'NMake tool PreprocessorDefinition
                'remove this simbols from define path
                Dim trimSymbolsNMake As String = "" & ChrW(39) & ChrW(34)

                ' if there is defines options for Preprocessor Definitions
                ' create list from includes controling the existing
                If NMakeTmp IsNot Nothing Then
                    ' get Preprocessor Definitions for NMake Tool: the include search paths available in IDE
                    macroarr = NMakeTmp.Split(delimStr.ToCharArray())

                    ' get the array with the evaluated defines and control if is already inside the Includes array
                    For i As Integer = 0 To macroarr.Length - 1
                        macroarr(i) = cfg.Evaluate(macroarr(i).Trim())
                        'also for merged file compiled as c or c++
                        macroarr(i) = macroarr(i).Trim(trimSymbolsNMake.ToCharArray())
                        ' if is already not in the defines array adding it to list
                        If ((Not String.IsNullOrEmpty(macroarr(i)))) Then
                            definesMACROlist.Add(macroarr(i))
                        End If
                       
                    Next
                End If
                'End NMake tool PreprocessorDefinition
            End If

        Catch ex As Exception
            LogFile.WriteLog("GetDefinesMAKE: " + ex.ToString())
        End Try
        LogFile.WriteLog("GetDefinesMAKE: Defines created")

        Return definesMACROlist

    End Function
    'added pseudo defines for windows platform
    Public Function GetDefinesMidlTool(Optional ByVal propSheet As VCProjectEngine.VCPropertySheet = Nothing) As String()

        ' Returns Nothing for the exact platform name "Win32" or when there is no MIDL tool.
        ' Otherwise it returns the split, macro-expanded definitions, which may include empty
        ' entries that GetDefines skips. The platform always comes from the shared cfg, even when
        ' propSheet is given.
        Dim midlTool As VCProjectEngine.VCMidlTool = Nothing
        Dim arrMidlOpt() As String = Nothing

        Try
            If propSheet Is Nothing Then
                ' properties of MIDL TOOL
                Dim CustomTools As VCProjectEngine.IVCCollection = cfg.Tools
                midlTool = CustomTools.Item("VCMidlTool")
            Else
                ' properties of MIDL TOOL

                Dim propSh As VCProjectEngine.IVCCollection = propSheet.Tools
                midlTool = propSh.Item("VCMidlTool")
                LogFile.WriteLog("GetDefinesMidlTool with prop sheet: " + propSheet.Name)
            End If

            If (Not GetPlatformName().Equals("Win32")) Then
                ' different compilers check
                If (midlTool Is Nothing) Then
                    ' Exit Try jumps past the split, so arrMidlOpt is still Nothing when returned.
                    Exit Try
                End If

                If midlTool.PreprocessorDefinitions IsNot Nothing Then
                    arrMidlOpt = midlTool.PreprocessorDefinitions.Split(delimStr.ToCharArray())
                End If
                If arrMidlOpt IsNot Nothing Then
                    For i As Integer = 0 To arrMidlOpt.Length - 1
                        arrMidlOpt(i) = cfg.Evaluate(arrMidlOpt(i))

                    Next
                End If
            Else
                Return Nothing
            End If
        Catch ex As Exception
            LogFile.WriteLog("GetDefinesMidlTool: " + ex.ToString())


        End Try
        LogFile.WriteLog("GetDefinesMidlTool: Defines created")
        Return arrMidlOpt

    End Function
    ' get Predefined macros used for analyser run
    Public Function GetPredefinedMacros(Optional ByVal propSheet As VCProjectEngine.VCPropertySheet = Nothing) As ArrayList

        Dim macroarrCfg() As String = Nothing
        Dim midlTool As VCProjectEngine.VCMidlTool = Nothing
        Dim listDefines As New ArrayList
        ' Holds the compiler tool's AdditionalOptions; the /GX, /EH and /GZ checks below search this
        ' string.
        Dim addOptions As String = ""
        Try
            ' Only ArgumentNullException is absorbed here. Any other failure reaches the outer
            ' handler, which returns Nothing for the whole list.
            Try
                If propSheet Is Nothing Then
                    ' properties of MIDL TOOL
                    Dim CustomTools As VCProjectEngine.IVCCollection = cfg.Tools
                    midlTool = CustomTools.Item("VCMidlTool")
                Else
                    ' properties of MIDL TOOL

                    Dim propSh As VCProjectEngine.IVCCollection = propSheet.Tools
                    midlTool = propSh.Item("VCMidlTool")
                    LogFile.WriteLog("GetPredefinedMacros with prop sheet: " + propSheet.Name)
                End If

                If compilerTool.AdditionalOptions IsNot Nothing Then
                    addOptions = compilerTool.AdditionalOptions
                End If
            Catch ex As ArgumentNullException
                addOptions = ""
            End Try
            Dim i As Integer = 0
            Dim valOpt As ArrayList = Nothing
            'extract additional defines from additional options
            If (Not String.IsNullOrEmpty(compilerTool.AdditionalOptions)) Then
                valOpt = ExtractAdditionalOptions(compilerTool.AdditionalOptions, "-d")
            End If
            If compilerTool.DefaultCharIsUnsigned Then
                'Calls to _CHAR_UNSIGNED to decide type char 
                listDefines.Add("_CHAR_UNSIGNED")
            End If
            If compilerTool.RuntimeTypeInfo Then
                ' Enable run-time type information (RTTI)
                listDefines.Add("_CPPRTTI")
            End If

            ' RuntimeLibrary holds the enum member name, so these cases compare names, and the
            ' default "" matches none of them. rtMultiThreadedDebugDLL gives _DLL, _MT and, unless
            ' a _DEBUG define was already seen, _DEBUG.
            Dim runtimeLibr As String = compilerTool.RuntimeLibrary
            Select Case runtimeLibr
                ' Flags to multithread defines
                Case runtimeLibraryOption.rtMultiThreaded.ToString()
                    listDefines.Add("_MT")
                Case runtimeLibraryOption.rtMultiThreadedDebug.ToString()
                    listDefines.Add("_MT")
                    If Not isDbgmacro Then
                        listDefines.Add("_DEBUG")
                    End If
                Case runtimeLibraryOption.rtMultiThreadedDLL.ToString()
                    listDefines.Add("_DLL")
                    listDefines.Add("_MT")
                Case runtimeLibraryOption.rtMultiThreadedDebugDLL.ToString()
                    listDefines.Add("_DLL")
                    listDefines.Add("_MT")
                    If Not isDbgmacro Then
                        listDefines.Add("_DEBUG")
                    End If
            End Select

            If (InStr(addOptions, "/GX") > 0) Or (InStr(addOptions, "/EH") > 0) Then
                'Enable exceptions
                'Handle exceptions with destructor unwinding in <eh.h>.
                listDefines.Add("_CPPUNWIND")
            End If
            Dim basicc As Boolean = False
            ' Enable error checking compile.
            If (InStr(addOptions, "/GZ") > 0) Then
                basicc = True
            End If
            ' BasicRuntimeChecks, SmallerTypeCheck, Detect64BitPortabilityProblems,
            ' OmitDefaultLibName and EnableEnhancedInstructionSet are only copied for
            ' VCCLCompilerTool and its shim. In any case, these defines are added only for the
            ' exact platform name "Win32".
            If GetPlatformName().Equals("Win32") Then
                ' check if we are on windows platform to reinstate pseudo defines
                If (compilerTool.BasicRuntimeChecks Or compilerTool.SmallerTypeCheck Or basicc) Then

                    listDefines.Add("__MSVC_RUNTIME_CHECKS") 'changed from _DEBUG

                End If
                If compilerTool.Detect64BitPortabilityProblems Then
                    listDefines.Add("_Wp64")
                End If
                If compilerTool.OmitDefaultLibName Then
                    listDefines.Add("_VC_NODEFAULTLIB")
                End If
                Select Case compilerTool.EnableEnhancedInstructionSet
                    ' EnableEnhancedInstructionSet was stored by implicit enum-to-String
                    ' conversion, which in VB gives the numeric value. That is why these cases
                    ' compare against CInt(...).ToString(). RuntimeLibrary was stored with
                    ' ToString() and so holds the member name.
                    Case CInt(enhancedInstructionSetType.isStreamingSIMDExtensions).ToString()
                        listDefines.Add("_M_IX86_FP=SIMD")
                    Case CInt(enhancedInstructionSetType.isStreamingSIMD2Extensions).ToString()
                        listDefines.Add("_M_IX86_FP=SIMD2")
                End Select

            End If

            Dim configMacros As String = GetConfigMacros(propSheet)
            If Not String.IsNullOrEmpty(configMacros) Then
                ' GetConfigMacros ends every entry with ";", so the trailing one is trimmed first
                ' to avoid an empty last define. "_AFXDLL;_UNICODE;UNICODE;" yields three entries.
                macroarrCfg = configMacros.TrimEnd(";").Split(";")
                For i = 0 To macroarrCfg.Length - 1
                    listDefines.Add(macroarrCfg(i))
                Next
            End If

            ' add additional defines from the additional options
            If Not valOpt Is Nothing Then
                For i = 0 To valOpt.Count - 1
                    valOpt(i) = cfg.Evaluate(valOpt(i))
                    ' The test uses the upper-cased value, but the original spelling is stored.
                    ' "-d _mt" is dropped once "_MT" is in the list, while "-d Foo" is checked as
                    ' "FOO".
                    If Not listDefines.Contains(CType(valOpt(i), String).ToUpperInvariant()) Then
                        listDefines.Add(valOpt(i))
                    End If
                Next
            End If


        Catch ex As Exception
            LogFile.WriteLog("GetPredefinedMacros: " + ex.ToString())
            Return Nothing
        End Try
        LogFile.WriteLog("Predefined macros added")
        Return listDefines

    End Function
    ''' <summary>
    ''' Every define is followed by ';', so a non-empty result always ends with one. The settings
    ''' come from propSheet when given, otherwise from the shared cfg.
    ''' </summary>
    Private Shared Function GetConfigMacros(Optional ByVal propSheet As VCProjectEngine.VCPropertySheet = Nothing) As String

        Dim definestring As String = ""
        Dim cfgOrSheet As VCConfiguration
        cfgOrSheet = cfg
        If (Not propSheet Is Nothing) Then
            cfgOrSheet = propSheet
        End If
        'Calls to _ATL_MIN_CRT to minimize CRT run-time library usage.
        If cfgOrSheet.ATLMinimizesCRunTimeLibraryUsage Then
            definestring = definestring + "_ATL_MIN_CRT;"
        End If
        ' Use MFC = USE MFC IN SHARED DLL VALUE 
        If cfgOrSheet.useOfMfc = useOfMfc.useMfcDynamic Then
            definestring = definestring + "_AFXDLL;"
        End If
        'Use of ATL
        ' this value implies a smaller total footprint. 
        If cfgOrSheet.useOfATL = useOfATL.useATLStatic Then
            definestring = definestring + "_ATL_STATIC_REGISTRY;"
        End If
        'Use = USE ATL IN DLL VALUE 
        If cfgOrSheet.useOfATL = useOfATL.useATLDynamic Then
            definestring = definestring + "_ATL_DLL;"
        End If
        ' defines for Character Set
        If cfgOrSheet.CharacterSet = charSet.charSetMBCS Then
            definestring = definestring + "_MBCS;"
        End If
        'when a Unicode definition is compiled, two predefined macros are automatically defined: _UNICODE 
        ' and UNICODE, with exactly the same meaning.
        If cfgOrSheet.CharacterSet = charSet.charSetUnicode Then
            definestring = definestring + "_UNICODE;"
            definestring = definestring + "UNICODE;"
        End If
        Return definestring
    End Function

    ''' <summary>
    ''' Returns "" when cfg or its platform is missing or reading fails. Callers compare against
    ''' "Win32" exactly, so "" takes the non-Win32 paths.
    ''' </summary>
    Public Shared Function GetPlatformName() As String
        Dim platformName As String = ""
        Dim platform As VCProjectEngine.VCPlatform = Nothing
        Try
            If (Not cfg Is Nothing) Then
                platform = cfg.Platform
                If Not platform Is Nothing Then
                    platformName = platform.Name
                    'shows win32 for standart SDk 
                    'win32amd for WINDOWS SERVER 2003 (AMD64) 
                    'win32x86 for COMPACT 2005 (EMULATION) 
                    'WinCE for WINDOWS Mobile 2005 (ARMV4)  
                    'Win32 for WINDOWS Mobile 2005 (EMULATION) 
                End If
            End If
        Catch ex As Exception
            LogFile.WriteLog(ex.ToString())
            Return ""
        End Try
        Return platformName
    End Function
    ' get settings from Global/default Property sheet
    Public Sub GetPropSheet(ByVal propSheet As VCProjectEngine.VCPropertySheet)
        ' Merges one property sheet into addIncludes and defines, which must already exist, then
        ' recurses into the sheets it inherits. User macros are added as "Name=Value" defines.
        ' compilerTool is left set to this sheet's tool.
        Dim i As Integer = 0
        Dim defineList As ArrayList
        Dim incDir As ArrayList
        Try
            ' get macros from the user define list in the property sheet of the project
            Dim macroCol As VCProjectEngine.IVCCollection = propSheet.UserMacros
            Dim macroLstPropPg As New ArrayList
            For Each macro As VCProjectEngine.VCUserMacro In macroCol
                macroLstPropPg.Add(macro.Name + "=" + macro.Value)
            Next

            ' This must run before GetIncludeDir and GetDefines below. Both read the compilerTool
            ' field, not their propSheet argument, to get include directories and compiler
            ' defines. GetPropertySheetSettings restores the project's own settings afterwards.
            compilerTool = GetCompilerTool(propSheet)
            incDir = GetIncludeDir(propSheet)
            defineList = GetDefines(propSheet)
            ' add comp options usefula for project
            For i = 0 To incDir.Count - 1
                If (addIncludes.IndexOf(incDir(i)) = -1) Then
                    addIncludes.Add(incDir(i))
                End If
            Next
            For i = 0 To defineList.Count - 1
                If (defines.IndexOf(defineList(i)) = -1) Then
                    defines.Add(defineList(i))
                End If
            Next
            For i = 0 To macroLstPropPg.Count - 1
                If (defines.IndexOf(macroLstPropPg(i)) = -1) Then
                    defines.Add(macroLstPropPg(i))
                End If
            Next

            'add only project's additional include dirs in the include Directories array
            If (Not VsUtills.VsVersion.Equals(My.Resources.vs10)) Then
                ' When VsVersion differs from My.Resources.vs10, nested sheets are read only if
                ' InheritedPropertySheets is non-empty. Otherwise each inherited sheet is read
                ' when its file exists.
                If Not String.IsNullOrEmpty(propSheet.InheritedPropertySheets) Then
                    For Each prSheet As VCPropertySheet In propSheet.PropertySheets
                        GetPropSheet(prSheet)
                    Next
                    Return
                End If
            Else
                Dim propSheetCol As IEnumerable = Nothing
                propSheetCol = propSheet.PropertySheets

                For Each prSheet As VCPropertySheet In propSheetCol
                    If (File.Exists(prSheet.PropertySheetFile)) Then
                        GetPropSheet(prSheet)
                        LogFile.WriteLog("PropertySheet: " + prSheet.PropertySheetFile)
                    End If
                Next
            End If
        Catch ex As Exception
            LogFile.WriteLog("GePropSheet: " + ex.ToString())
        End Try
    End Sub
    ' get settings from Property sheets
    Public Sub GetPropertySheetSettings()
        ' Reads every project property sheet whose file exists. compilerTool is saved first and
        ' restored afterwards because GetPropSheet replaces it for each sheet.
        Dim storeCompilerTool As CompilerToolOptions
        Dim propSheetCol As System.Collections.IEnumerable = Nothing
        Dim prjpropSheet As VCPropertySheet = Nothing
        Try
            ' store comp option of the project
            storeCompilerTool = compilerTool
            Directory.SetCurrentDirectory(projVCProjectDirectory)
            propSheetCol = cfg.PropertySheets

            For Each prjpropSheet In propSheetCol
                If (File.Exists(prjpropSheet.PropertySheetFile)) Then
                    GetPropSheet(prjpropSheet)
                    LogFile.WriteLog("PropertySheet: " + prjpropSheet.PropertySheetFile)
                End If
            Next
            compilerTool = storeCompilerTool
        Catch ex As Exception
            LogFile.WriteLog("GetPropertySheetSettings: " + ex.ToString())
        End Try


    End Sub
    ' get the file name of personality file
    Public Shared Function GetVSAnlayserFileName(ByVal prjName As String, ByVal platform As String, _
                    ByVal cfgName As String, Optional ByVal fileName As String = Nothing, _
                    Optional ByVal create As pchOption = pchOption.pchNone) As String

        ' A given fileName is returned unchanged. Otherwise the name is prjName + "_" + platform +
        ' cfgName, then "_create" or "_use" only when pretok is set, then ".p_a". "App", "Win32"
        ' and "Debug" give "App_Win32Debug.p_a" inside the personality folder, joined by plain
        ' concatenation.
        Dim persFile As String
        If (fileName Is Nothing) Then

            fileName = prjName + "_"
            fileName += platform
            fileName += cfgName
            If (pretok) Then
                If (create = pchOption.pchCreateUsingSpecific) Then
                    fileName += "_create"
                ElseIf (create = pchOption.pchUseUsingSpecific) Then
                    fileName += "_use"
                End If
            End If
            fileName += ".p_a"
            persFile = VSProjectConverter.CreatePersonalityFolder() + fileName
        Else
            persFile = fileName
        End If
        LogFile.WriteLog("GetVSAnlayserFileName:" + persFile)
        Return persFile
    End Function

    ''' <summary>
    ''' Returns "" when usrAnlPers is set, the path alone when onlyFileName is set, and Nothing when
    ''' writing fails. Otherwise it returns the path of the written file.
    ''' </summary>
    Public Function CreateVSAnalyserPers(ByVal vcproj As VCProjectEngine.VCProject, Optional ByVal onlyFileName As Boolean = False, _
                                         Optional ByVal fileName As String = Nothing, _
                                         Optional ByVal create As pchOption = pchOption.pchNone) As String
        Dim fullIncList As ArrayList = New ArrayList



        'get name of VS analyser personality
        If (usrAnlPers) Then
            Return ""
        End If
        ' The flags are reset for each file. ExtendAddOpt below sets them when the user options
        ' file already has a -ppf or -ppl option, and that suppresses the defaults written near
        ' the end.
        ppfFlag = False
        pplFlag = False
        fileName = GetVSAnlayserFileName(projVCName, platformVCName, cfg.ConfigurationName, fileName, create)

        If (onlyFileName) Then
            Return fileName
        End If

        LogFile.WriteLog("Start creating VC analyser personality")
        Try


            ' GetIncludeDirProject runs first because it may fill the shared sysIncludeDir that
            ' GetIncludeDir tests. GetIncludeFullList later replaces sysIncludeDir from VsUtills.
            addIncDirPrj = New ArrayList
            addIncDirPrj = GetIncludeDirProject(vcproj)


            addIncludes = New ArrayList
            addIncludes = GetIncludeDir()

            ' GetIncludeDir has set the current directory to the project directory.
            ' GetIncludeFullList and GetIncludeSearchPath resolve relative paths against it, so
            ' they must run after it.
            fullIncList = GetIncludeFullList(vcproj)
            addInclSP = New ArrayList
            addInclSP = GetIncludeSearchPath()

            defines = New ArrayList
            defines = GetDefines()
            ' This must come after GetIncludeDir and GetDefines. Property sheet results are
            ' appended to addIncludes and defines, skipping entries already present.
            GetPropertySheetSettings()
        Catch ex As System.InvalidCastException
            LogFile.WriteLog("Exception: " + vbCrLf + ex.ToString())

        End Try
        ' for each projects a personality file will be created
        ' the file contains the reference to the project, platform and configuration
        Dim vsPersFile As String

        Dim outputVCProject As String
        Dim indexArray As Integer
        Dim sw As StreamWriter = Nothing

        Try

            ' creating personality file for VS analyser
            ' Overwrites any existing file and writes in the system's default ANSI code page.
            sw = New StreamWriter(fileName, False, System.Text.Encoding.Default)

            outputVCProject = GetOutputVCProject()

            indexArray = 0
            ' User options go first, with their paths made absolute by ExtendAddOpt.
            If Not String.IsNullOrEmpty(anlAddOptFileName) Then
                Try
                    Dim anlAddOptList As New ArrayList
                    ExtendAddOpt(anlAddOptFileName, anlAddOptList, "")
                    For indexArray = 0 To anlAddOptList.Count - 1
                        sw.WriteLine(anlAddOptList(indexArray))
                    Next
                Catch ex As Exception
                    LogFile.WriteLog("anlAddOptFileName: " + vbCrLf + ex.ToString())
                End Try

            End If

            ' add additional includes from projects 
            If Not (addIncDirPrj Is Nothing) Then
                ' write "-i" options for all Include dirs, result looks like:
                '-i incl_dir1
                '-i incl_dir2
                '-i incl_dir3
                For indexArray = 0 To addIncDirPrj.Count - 1
                    ' QAC gets project include directories as -i, other products as -si. Each
                    ' directory also gets a -q line with the same quoted path.
                    If (product = "QAC") Then
                        sw.WriteLine("-i " & CType(Chr(34), String) & addIncDirPrj(indexArray) & CType(Chr(34), String))
                    Else
                        sw.WriteLine("-si " & CType(Chr(34), String) & addIncDirPrj(indexArray) & CType(Chr(34), String))
                    End If
                    sw.WriteLine("-q " & CType(Chr(34), String) & addIncDirPrj(indexArray) & CType(Chr(34), String))
                Next
            End If

            'add output project directory
            If Not String.IsNullOrEmpty(outputVCProject) Then

                If Not addIncDirPrj Is Nothing Then

                    ' A case-sensitive match. Both sides come from Path.GetFullPath without
                    ' lower-casing, so identical spellings match.
                    If (addIncDirPrj.IndexOf(outputVCProject) < 0) Then

                        sw.WriteLine("-i " + CType(Chr(34), String) + outputVCProject + CType(Chr(34), String))
                    End If
                Else
                    sw.WriteLine("-i " + CType(Chr(34), String) + outputVCProject + CType(Chr(34), String))
                End If
            End If

            sw.WriteLine("-q " + CType(Chr(34), String) + outputVCProject + CType(Chr(34), String))


            If Not addIncludes Is Nothing Then
                For indexArray = 0 To addIncludes.Count - 1
                    If Not String.IsNullOrEmpty(addIncludes(indexArray)) Then
                        sw.WriteLine("-i " & CType(Chr(34), String) & addIncludes(indexArray) & CType(Chr(34), String))
                        LogFile.WriteLog("Includes files: " & addIncludes(indexArray))
                    End If
                Next
            End If
            If Not fullIncList Is Nothing Then
                For indexArray = 0 To fullIncList.Count - 1
                    If Not String.IsNullOrEmpty(fullIncList(indexArray)) Then
                        ' Both lists hold lower-cased full paths, so this skips directories
                        ' already written from addIncludes.
                        If (addIncludes Is Nothing OrElse addIncludes.IndexOf(fullIncList(indexArray)) < 0) Then
                            sw.WriteLine("-i " & CType(Chr(34), String) & fullIncList(indexArray) & CType(Chr(34), String))
                            LogFile.WriteLog("Includes files: " & fullIncList(indexArray))
                        End If
                    End If
                Next
            End If

            If Not addInclSP Is Nothing Then
                For indexArray = 0 To addInclSP.Count - 1
                    If Not String.IsNullOrEmpty(addInclSP(indexArray)) Then
                        sw.WriteLine("-i " & CType(Chr(34), String) & addInclSP(indexArray) & CType(Chr(34), String))
                        LogFile.WriteLog("Includes filesMU: " & addInclSP(indexArray))
                    End If
                Next
            End If
            If Not defines Is Nothing Then
                ' write macro options -d
                For indexArray = 0 To defines.Count - 1
                    If Not String.IsNullOrEmpty(defines(indexArray)) Then
                        sw.WriteLine("-d " & CType(Chr(34), String) & defines(indexArray) & CType(Chr(34), String))
                    End If
                Next
            End If

            ' Written only when no trimmed line of the additional options file started with -ppl
            ' or -pplist.
            If (pplFlag = False) Then
                sw.WriteLine("-pplist+")
            End If
            If (ppfFlag = False) Then
                sw.WriteLine("-ppfilename+")
            End If
            ' These settings in the Lint-Environment can be brought to IDE environment for VS
            If Not String.IsNullOrEmpty(tab) Then
                sw.WriteLine("-tab " + tab)
            End If
            If Not String.IsNullOrEmpty(indent) Then
                If (product = "QAC") Then
                    sw.WriteLine("-indentlevel " + indent)
                Else
                    sw.WriteLine("-layoutindentwidth " + indent)
                End If
            End If
            ' "=" binds tighter than "And", so this reads as (create = pchCreateUsingSpecific) And
            ' pretok.
            If (create = pchOption.pchCreateUsingSpecific And pretok) Then
                sw.WriteLine("-via " + CType(Chr(34), String) + VSProjectConverter.CreatePersonalityFolder() + "cpph.via" + CType(Chr(34), String))
            End If

            sw.Close()
            vsPersFile = fileName
        Catch ex As Exception
            vsPersFile = Nothing
            LogFile.WriteLog(ex.ToString())
            If sw IsNot Nothing Then
                sw.Close()
            End If
        End Try
        LogFile.WriteLog("CreateVSAnalyserPers: " + vsPersFile)
        Return vsPersFile
    End Function

    ' get output project 
    Public Shared Function GetOutputVCProject() As String

        ' The output directory is macro-expanded and made absolute against the current directory;
        ' its case is kept.
        Dim outputVCProject As String = ""

        outputVCProject = cfg.Evaluate(cfg.OutputDirectory)
        If (Not outputVCProject Is Nothing) Then
            outputVCProject = Path.GetFullPath(outputVCProject)
        End If
        LogFile.WriteLog("getOutputVCProject: " + outputVCProject)
        Return outputVCProject
    End Function


    ' supported for QAC options
    Public Shared Sub ExtendAddOpt(ByVal addOptFile As String, ByRef list As ArrayList, ByRef resFile As String)

        ' Appends every line of addOptFile to list, with path options rewritten by extLine, and
        ' records -ppf/-ppl options in the shared flags. When resFile is non-empty, the whole
        ' list, including entries it held before, is also written there. On error, the lines read
        ' so far stay in list.
        Try

            Using reader As StreamReader = New StreamReader(addOptFile)
                Dim line As String

                line = reader.ReadLine()
                While line IsNot Nothing
                    Dim resline As String = extLine(line)
                    setPPFlags(line)
                    list.Add(resline)
                    line = reader.ReadLine()
                End While
            End Using
            If Not String.IsNullOrEmpty(resFile) Then

                Dim writer As StreamWriter = New StreamWriter(resFile)
                Dim i As Integer = 0
                For i = 0 To list.Count - 1

                    writer.WriteLine(list(i))


                Next
                writer.Close()
            End If

        Catch ex As Exception

            LogFile.WriteLog("ExtendAddOpt: " + ex.ToString())
        End Try

    End Sub
    ''' <summary>
    ''' Returns the line unchanged unless it starts with one of the optList prefixes and its path
    ''' can be made absolute (an empty path cannot). In that case
    ''' the path is trimmed of spaces and quotes, made absolute against the current directory and
    ''' quoted again: -i "..\inc" with current directory C:\prj gives -i "C:\inc". Leading
    ''' whitespace is not trimmed here, so an indented option is copied as it is.
    ''' </summary>
    Private Shared Function extLine(ByVal line As String) As String
        Dim i As Integer
        extLine = line


        For i = 0 To optList.Length - 1

            If (line.StartsWith(optList(i))) Then
                Dim optPath As String

                optPath = line.Substring(optList(i).Length)
            
                ' Spaces and quotes are removed from both ends: " "..\inc" " becomes ..\inc.
                optPath = optPath.Trim(" "c, """"c)
                Try
                    optPath = Path.GetFullPath(optPath)
                Catch ex As Exception
                    Return extLine
                End Try
                extLine = optList(i) + """" + optPath + """"
                Return extLine

            End If

        Next


    End Function
    ' check if additional options contains ppf or pplist options
    ' if not then for VS it's necessary to add.

    Private Shared Sub setPPFlags(ByVal line As String)

        ' Unlike extLine, this trims leading blanks first. Matching is by prefix, so "-ppf" also
        ' covers "-ppfilename", "-ppf+" and "-ppf-".
        Dim i As Integer = 0
        line = line.Trim()
        For i = 0 To ppfList.Length - 1

            If (line.StartsWith(ppfList(i))) Then

                ppfFlag = True

            End If

        Next

        For i = 0 To pplList.Length - 1

            If (line.StartsWith(pplList(i))) Then

                pplFlag = True

            End If

        Next

    End Sub

End Class
