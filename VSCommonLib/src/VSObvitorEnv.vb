Imports System.IO
Imports System.Collections.Specialized
Imports Microsoft.Win32


'/////////////////////////////////////////////////////////////////////////////////
'//
'// – FILE :        VSObvitorEnv.vb
'//
'// – Project:      VSCommonLib(library)
'//
'// – Subsystem:    ---
'//
'// – Description:  Handle all VS env variables.
'//
'/////////////////////////////////////////////////////////////////////////////////

Public Class VSObvitorEnv
    Inherits System.Object
    Private Shared dllLoc As String = ""

    ''' <summary>
    '''  set QA dll base folder only for debug purpose
    ''' </summary>
    Public Shared Property QADllLoc() As String
        Get
            Return dllLoc
        End Get
        Set(ByVal value As String)
            dllLoc = value
        End Set
    End Property

    ''' <summary>
    ''' Get the QA configuration path 
    ''' </summary>
    ''' <returns>Install folder</returns>
    Public Shared Function Get_QAVSPath() As String

        Dim retVal As String = ""
        Dim location As String
        Dim localAssembly As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly()
        Dim info As DirectoryInfo
        location = localAssembly.Location
        retVal = System.IO.Path.GetDirectoryName(location)
        info = New DirectoryInfo(retVal)
        ' Returns the folder above the assembly's folder with a trailing backslash, e.g.
        ' C:\X\bin\a.dll gives C:\X\.
        retVal = info.Parent.FullName & "\"
        Return retVal
    End Function

    ''' <summary>
    ''' Return path to QAVSAddin.ini
    ''' </summary>
    ''' <returns>Product Setting file full path</returns>
    Public Shared Function GetAddinInitFile() As String
        ' Built from QADllLoc, not Get_QAVSPath. With the empty default, the path is relative and
        ' resolves against the current directory.
        Return QADllLoc & "bin\" & My.Resources.AddinInitFile
    End Function

    ''' <summary>
    ''' Return Product configuration folder
    ''' </summary>
    ''' <returns>User config folder</returns>
    Public Shared Function GetUserAppFolder() As String
        Dim appFolder As String = "\ELRIFEN\" & VsUtills.ProductName & "\"
        ' Example: <Documents>\ELRIFEN\<ProductName>\, ending in a backslash so "bin\" can be
        ' appended.
        Return Environment.GetFolderPath(Environment.SpecialFolder.Personal) & appFolder
    End Function

    ''' <summary>
    ''' Return Product configuration file
    ''' </summary>
    ''' <returns>User config file</returns>
    Public Shared Function GetUserAppFile() As String
        Return GetUserAppFolder() & "bin\" & My.Resources.AddinInitFile
    End Function


    ''' <summary>
    ''' Get Product path 
    ''' </summary>
    ''' <param name="product">prod could be: "QACPP" or "QAC"</param>
    ''' <returns>Get the path from QACPath, QACPPPath settings</returns>
    Public Shared Function getProductPath(ByVal product As String) As String

        Dim retVal As String = ""
        Dim userSettings As MySettings = New MySettings()
        Dim strBinPath As String
        Dim defaultFNme As String
        Dim sdefaultFile As MySettings
        Try
            userSettings.DocumentName = GetUserAppFile()
            If (product = "QAC") Then
                ' A set path gets exactly one trailing backslash, e.g. C:\QAC\\ becomes C:\QAC\.
                retVal = userSettings.MyGet("QACPath", False).TrimEnd("\"c)
                If Not String.IsNullOrEmpty(retVal) Then
                    retVal &= "\"
                    If (Not System.IO.Directory.Exists(retVal)) Then
                        ' Path and version are cleared together, so IsProduct and Get_QACVersion
                        ' stop reporting the product once its folder is missing.
                        userSettings.MyPut("QACPath", "")
                        userSettings.MyPut("QACVersion", "")
                        retVal = ""
                    End If
                End If
            Else
                retVal = userSettings.MyGet("QACPPPath", False).TrimEnd("\"c)
                If Not String.IsNullOrEmpty(retVal) Then
                    retVal &= "\"
                    If (Not System.IO.Directory.Exists(retVal)) Then
                        userSettings.MyPut("QACPPPath", "")
                        userSettings.MyPut("QAC++Version", "")
                        retVal = ""
                    End If
                End If
            End If
            strBinPath = retVal & "bin\"

            ' When the stored folder is gone, the keys are also cleared in the add-in init file,
            ' not only in the user file.
            If Not Directory.Exists(retVal) Then
                strBinPath = "" 'product path does not lead to a bin directory with an executable
                defaultFNme = GetAddinInitFile()
                sdefaultFile = New MySettings()
                sdefaultFile.DocumentName = defaultFNme
                If (product.Equals("QAC")) Then
                    sdefaultFile.MyPut("QACPath", "")
                    sdefaultFile.MyPut("QACVersion", "")
                Else
                    sdefaultFile.MyPut("QACPPPath", "")
                    sdefaultFile.MyPut("QAC++Version", "")
                End If

            End If
            ' Both values are empty only when the folder was not found, so "" means the product is
            ' not usable.
            If (String.IsNullOrEmpty(strBinPath) Or String.IsNullOrEmpty(retVal)) Then
                retVal = ""
            End If
        Catch ex As Exception
            LogFile.WriteLog("VSObvitorEnv>getProductpath: " & ex.ToString())
        End Try
        Return retVal
    End Function

    ''' <summary>
    ''' Check if QAC is installed
    ''' </summary>
    ''' <remarks>QAC version is saved in the user configuration file</remarks>
    ''' <returns>If user set - true else false</returns>
    Private Shared Function IsQAC() As Boolean
        ' Starts as True, so an exception while reading the file reports the product as set.
        Dim retVal As Boolean = True
        Dim userSettings As MySettings = New MySettings()
        Dim ver As String = ""
        Try
            userSettings.DocumentName = GetUserAppFile()
            ver = userSettings.MyGet("QACVersion", False)
            If (String.IsNullOrEmpty(ver)) Then
                retVal = False
            End If
        Catch ex As Exception
            LogFile.WriteLog("VSObvitorEnv>isQAC: " & ex.ToString())
        End Try
        Return retVal
    End Function

    ''' <summary>
    ''' Check if QACPP is installed
    ''' </summary>
    ''' <remarks>QAC++ version is saved in the user configuration file</remarks>
    ''' <returns>If user set - true else false</returns>
    Private Shared Function IsQACPP() As Boolean
        Dim retVal As Boolean = True
        Dim userSettings As MySettings = New MySettings()
        Dim ver As String = ""
        Try
            userSettings.DocumentName = GetUserAppFile()
            ver = userSettings.MyGet("QAC++Version", False)
            If (String.IsNullOrEmpty(ver)) Then
                retVal = False
            End If
        Catch ex As Exception
            LogFile.WriteLog("VSObvitorEnv>isQACPP: " & ex.ToString())
        End Try
        Return retVal
    End Function

    ''' <summary>
    ''' Check if the product is set in the config file
    ''' </summary>
    ''' <returns>True if it is set</returns>
    Public Shared Function IsProduct(ByVal product As String) As Boolean
        ' The comparison is case-sensitive, and any value other than exactly "QAC" is treated as
        ' QAC++.
        If (product = "QAC") Then
            Return IsQAC()
        Else
            Return IsQACPP()
        End If
    End Function
    ''' <summary>
    ''' Get the installed QAC version from the user config file
    ''' </summary>
    ''' <returns>QAC Version</returns>
    Public Shared Function Get_QACVersion() As String
        Dim retVal As String = Nothing
        Dim userSettings As MySettings = New MySettings()
        Try
            userSettings.DocumentName = GetUserAppFile()
            retVal = userSettings.MyGet("QACVersion", False)
            If String.IsNullOrEmpty(retVal) Then
                retVal = Nothing
            Else
                ' A stored version counts only while getProductPath still finds the folder;
                ' otherwise the version is erased from the user file as well.
                If (String.IsNullOrEmpty(getProductPath("QAC"))) Then
                    userSettings.MyPut("QACVersion", "")
                    retVal = Nothing
                End If
            End If
        Catch ex As Exception
            LogFile.WriteLog("VSObvitorEnv>get_QACVersion: " & ex.ToString())
        End Try
        Return retVal
    End Function

    ''' <summary>
    ''' Get the installed QAC++ version from the user config file
    ''' </summary>
    ''' <returns>QAC++ Version</returns>
    Public Shared Function Get_QACPPVersion() As String
        Dim retVal As String = Nothing
        Dim userSettings As MySettings = New MySettings()
        Try
            userSettings.DocumentName = GetUserAppFile()
            retVal = userSettings.MyGet("QAC++Version", False)
            If String.IsNullOrEmpty(retVal) Then
                retVal = Nothing
            Else
                ' Same rule as for QAC: the version is dropped and erased when the QAC++ folder no
                ' longer resolves.
                If (String.IsNullOrEmpty(getProductPath("QACPP"))) Then
                    userSettings.MyPut("QAC++Version", "")
                    retVal = Nothing
                End If
            End If
        Catch ex As Exception
            LogFile.WriteLog("VSObvitorEnv>get_QACPPVersion: " & ex.ToString())
        End Try
        Return retVal
    End Function

    ''' <summary>
    '''  Set environment variables needed in QA
    ''' </summary>
    ''' <returns>True if the init was done without errors</returns>
    Public Shared Function SetObvitorEnv(ByVal product As String) As Boolean
        Dim strBinPath As String, strproductpath As String
        Dim strOrgBinPath As String
        Dim strbrowser As String
        Dim browserKey As RegistryKey

        Dim strTemp As String
        Dim item As System.Collections.DictionaryEntry
        Dim vskey As String, vskeyVal As String
        Dim sOutDir As String
        Try
            Dim listProdEnv As StringDictionary = New StringDictionary()
            Dim addinSettings As MySettings = New MySettings()
            addinSettings.DocumentName = VSObvitorEnv.GetAddinInitFile()
            ' Upper-casing first lets "qac" match the case-sensitive "QAC" test in getProductPath.
            ' It also gives upper-case variable names such as QACPATH.
            product = product.ToUpperInvariant()
            strproductpath = getProductPath(product)

            ' PATH is changed before the browser lookup below, so if a later step throws, PATH
            ' stays extended but none of the product variables are set.
            strOrgBinPath = ""
            strOrgBinPath = Environment.GetEnvironmentVariable("PATH")

            ' The product bin folder is appended only when it is not already in PATH, so repeated
            ' calls do not grow it. The change is process-wide and is inherited by processes
            ' started afterwards.
            If Not strOrgBinPath.Contains(strproductpath & "\bin") Then
                strBinPath = strOrgBinPath & ";" & strproductpath & "\bin"
                Environment.SetEnvironmentVariable("PATH", strBinPath)
            End If

            browserKey = Registry.ClassesRoot.OpenSubKey("HTTP\\shell\\open\\command\\", False)
            strTemp = CStr(browserKey.GetValue(""))
            browserKey.Close()
            strbrowser = strTemp.Trim(""""c)
            ' The command is cut at its first dot and ".exe" is added back, e.g. "C:\Apps\web.exe"
            ' "%1" gives C:\Apps\web.exe. A command with no dot makes Substring throw, and the
            ' function returns False.
            strbrowser = strbrowser.Substring(0, strbrowser.IndexOf("."))
            If (strbrowser.EndsWith(".")) Then
                strbrowser &= "exe"
            Else
                strbrowser &= ".exe"
            End If

            sOutDir = VsUtills.GetOutputDir(product, "", False)

            ' StringDictionary.Add throws on a duplicate key; the names below are all distinct for
            ' one product.
            listProdEnv.Add(product & "PATH", strproductpath)
            ' strproductpath already ends with a backslash, so C:\QAC\ gives QACBIN=C:\QAC\bin\.
            listProdEnv.Add(product & "BIN", strproductpath & "bin" & "\")
            listProdEnv.Add(product & "TEMP", My.Application.GetEnvironmentVariable("TEMP"))
            listProdEnv.Add(product & "OUTPATH", sOutDir)
            listProdEnv.Add(product & "HELPFILES", strproductpath & "help" & "\")
            listProdEnv.Add("ELRIFEN_DEFAULT_BROWSER", strbrowser)

            ' Taken from the add-in init file, not from the user file.
            listProdEnv.Add("QAVSADDIN", addinSettings.MyGet("AddinPath", False))

            For Each item In listProdEnv
                vskey = CStr(item.Key)
                vskeyVal = CStr(item.Value)
                Environment.SetEnvironmentVariable(vskey, vskeyVal)
            Next
        Catch ex As Exception
            LogFile.WriteLog("VSObvitorEnv>SetObvitorEnv: " & ex.ToString())
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Check if the file extension is in the Analyse list - file extension is not part of the filter
    ''' </summary>
    ''' <param name="ext">File extension</param>
    ''' <param name="srcFlt">Source filter list</param>
    ''' <returns>true if the file extension is in filter, false otherwise</returns>
    Public Shared Function ExtInSrcFilter(ByVal ext As String, ByVal srcFlt As String) As Boolean
        Dim sFilter() As String
        Dim res As Boolean = False
        Dim fltItem As String

        Try
            If (ext Is Nothing) Then
                Return res
            End If

            ' Matching ignores case and trims each filter entry but not ext, so ext must be
            ' written as the entries are, e.g. ".cpp" matches ".CPP" in "*.c; .CPP".
            ext = ext.ToLower()
            ' A Nothing filter throws here, and the catch returns False.
            srcFlt = srcFlt.ToLower()
            If (Not String.IsNullOrEmpty(srcFlt)) Then
                sFilter = srcFlt.Split(";"c, ","c)

                For Each fltItem In sFilter
                    If (ext.Equals(fltItem.ToLower().Trim())) Then
                        res = True
                        Return res
                    End If
                Next fltItem

            Else
                res = False
            End If
        Catch ex As Exception
            LogFile.WriteLog("ExtInSrcFilter: exception")
            Return False
        End Try

        Return res
    End Function
    ''' <summary>
    ''' Get analyse filter for the vcproj
    ''' </summary>
    ''' <param name="prodFilter">Product filter</param>
    ''' <param name="vcprojName">Active project</param>
    ''' <param name="onlyHdr">if it's analyse headers and the product is QAC++</param>
    ''' <returns>File filter</returns>
    Public Shared Function GetSrcFilter(ByVal prodFilter As String, ByVal vcprojName As String, _
                                                           Optional ByVal onlyHdr As Boolean = False, Optional ByVal qasetFile As String = "") As String

        Dim retVal As String = ""
        Dim qaVsct As MySettings = New MySettings()
        Dim userAppPath As String = GetUserAppFolder()
        Dim qasettings As MySettings = New MySettings()
        Dim anHdr As Boolean = False
        Dim prodForHdrs As String = ""
        Dim hdrExt As String = ""
        If String.IsNullOrEmpty(prodFilter) = True Then
            Return retVal
        End If

        ' The product chosen for header analysis comes from this shared config, not from the
        ' per-project settings.
        qaVsct.DocumentName = userAppPath & "bin\QAVSConfig.exe.config"

        Try
            If (String.IsNullOrEmpty(qasetFile)) Then
                ' With no explicit file, the per-project settings for this product are used.
                qasettings.DocumentName = VsUtills.VCProjectUserSettings(vcprojName, prodFilter, Nothing, "", False)
            Else
                qasettings.DocumentName = qasetFile
            End If
            retVal = qasettings.MyGet("TBSrcExt.Text", False).ToLower()
            ' A value that Convert.ToBoolean cannot parse throws, and the whole filter comes back
            ' empty.
            anHdr = Convert.ToBoolean(qasettings.MyGet("CBAnalyseHdr.Checked", False))
            prodForHdrs = qaVsct.MyGet("ProductForHeaders.Text", False)
            ' Header extensions are added only when this product is the one configured for headers
            ' and header analysis is checked, e.g. "*.c;*.cpp" plus "*.h" gives "*.c;*.cpp;*.h".
            If (prodForHdrs = prodFilter) And anHdr Then
                hdrExt = qasettings.MyGet("TBHdrExt.Text", False).ToLower()
                retVal = retVal & ";" & hdrExt
            End If

            ' With onlyHdr, the result is "" whenever the header condition above did not hold.
            If onlyHdr = True Then
                Return hdrExt
            End If
        Catch ex As Exception
            LogFile.WriteLog("VsObvitorEnv/getSrcFilter: " & ex.ToString())
            retVal = ""
        End Try

        Return retVal
    End Function

    ''' <summary>
    ''' Construct Qa products Regstry path
    ''' </summary>
    Public Shared Function GetProdKeyString(ByVal product As String) As String
        Dim MachineListProdKeys As RegistryKey
        Dim RegKey As String
        Dim retVal As String = ""
        Try
            ' The 64-bit key is used only when the first key cannot be opened. The fallback itself
            ' is not checked.
            If (product.Equals("QAC")) Then
                RegKey = My.Resources.QACKEY
                MachineListProdKeys = Registry.LocalMachine.OpenSubKey(RegKey, False)
                If (MachineListProdKeys Is Nothing) Then
                    RegKey = My.Resources.QAC64KEY
                End If
                retVal = RegKey
            Else
                RegKey = My.Resources.QACPPKEY
                MachineListProdKeys = Registry.LocalMachine.OpenSubKey(RegKey, False)
                If (MachineListProdKeys Is Nothing) Then
                    RegKey = My.Resources.QACPP64KEY
                End If
                retVal = RegKey
            End If
            If MachineListProdKeys IsNot Nothing Then MachineListProdKeys.Close()

        Catch ex As Exception
            LogFile.WriteLog("getProdKeyString: " & ex.ToString())

        End Try
        Return retVal
    End Function

    ''' <summary>
    ''' Get Keys List for a qa product
    ''' </summary>
    Public Shared Function GetListKeys(ByVal product As String) As ArrayList
        Dim listVers As ArrayList = Nothing

        Try
            If (product.ToUpperInvariant().Equals("QAC")) Then
                listVers = ListKeys(My.Resources.qcmin, My.Resources.qmax, GetProdKeyString("QAC"))
            Else
                ' The minimum QAC++ version depends on the IDE version. For any IDE version not
                ' listed, the result stays Nothing, as it does after an exception.
                If (VsUtills.VsVersion = "2005") Then
                    listVers = ListKeys(My.Resources.qp05min, My.Resources.qmax, GetProdKeyString("QACPP"))
                End If
                If (VsUtills.VsVersion = "2008") Then
                    listVers = ListKeys(My.Resources.qp08min, My.Resources.qmax, GetProdKeyString("QACPP"))
                End If
                If (VsUtills.VsVersion = "2010") Then
                    listVers = ListKeys(My.Resources.qp10min, My.Resources.qmax, GetProdKeyString("QACPP"))
                End If

            End If
        Catch ex As Exception
            LogFile.WriteLog("GetListKeys: " & ex.ToString())
        End Try
        Return listVers
    End Function
    ''' <summary>
    ''' List product List Keys for one version
    ''' </summary>
    ''' <param name="minSup">Minmum supported version</param>
    ''' <param name="maxSup">Maximum supported version</param>
    ''' <param name="keyName">product key</param>
    Public Shared Function ListKeys(ByVal minSup As String, ByVal maxSup As String, ByVal keyName As String) As ArrayList
        Dim listVers As ArrayList = New ArrayList()
        Dim tempListVers As String()
        Dim minCr As Integer
        Dim maxCr As Integer
        Dim idx As Integer
        Dim item As String
        ' A missing product key makes OpenSubKey return Nothing and GetSubKeyNames throw; there is
        ' no catch here, so the exception reaches the caller (GetListKeys logs it and returns
        ' Nothing).
        Using prodKey As RegistryKey = Registry.LocalMachine.OpenSubKey(keyName, False)
            tempListVers = prodKey.GetSubKeyNames()
        End Using

        If (tempListVers.Length > 0) Then
            For idx = 0 To tempListVers.Length - 1
                item = tempListVers(idx)
                ' Comparison is by text, not by number, and both bounds are inclusive, so "10.0"
                ' sorts before "7.0" and falls outside a range of "7.0" to "9.9".
                minCr = String.Compare(item, minSup)
                maxCr = String.Compare(item, maxSup)
                If (minCr >= 0) And (maxCr <= 0) Then
                    listVers.Add(item)
                End If
            Next
        End If
        Return listVers
    End Function
    ''' <summary>
    ''' Get installation path for the version
    ''' </summary>
    ''' <param name="product">QA Product</param>
    ''' <param name="ver">Version number</param>
    ''' <returns>the path were the product is installed</returns>
    Public Shared Function GetPathFromVer(ByVal product As String, ByVal ver As String) As String
        Dim prodKey As String
        Dim regkey As Microsoft.Win32.RegistryKey
        Dim retVal As String = ""
        Dim qacpath As String
        Try
            If product.Equals("QAC") Then
                prodKey = GetProdKeyString("QAC") & ver & "\\"
            Else
                prodKey = GetProdKeyString("QACPP") & ver & "\\"
            End If
            ' A missing version key leaves regkey as Nothing; the resulting exception is logged
            ' and "" is returned.
            regkey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(prodKey)
            qacpath = CStr(regkey.GetValue("Path"))
            If (Not String.IsNullOrEmpty(qacpath)) Then
                retVal = CStr(regkey.GetValue("Path"))
                ' A non-empty result always ends with a backslash.
                If (Not retVal.EndsWith("\")) Then
                    retVal = retVal & "\"
                End If
            End If
            regkey.Close()

        Catch ex As Exception
            LogFile.WriteLog("Cannot find registry key for: " & product & " version: " + ver)
        End Try
        Return retVal
    End Function
End Class
'/////////////////////////////////////////////////////////////////////////////////
'//
'// – END OF FILE : VSObvitorEnv.vb
'//
'/////////////////////////////////////////////////////////////////////////////////
