' Wraps a native licence library so that product licences are taken before analysis and given back
' afterwards. Lock derives a version number and a TProduct value from the product name and makes
' the product's bin folder the working directory. It then takes one of two branches: when
' isReprise holds it sets the version and calls Grab_Licence, otherwise it sets the version, grabs
' the product and tests PARSER_ENABLER. The shared hasProdLic flag holds the outcome of the latest
' grab; Test and UserTest skip the library while it is False, and Unlock and ReleaseFlexLM release
' only while it is True.
Imports System.Runtime.InteropServices
Imports System.ComponentModel
Imports System.IO
Imports System.Windows.Forms

''' <summary>
''' All state is Shared, so the flag and version are one per process and creating an instance has
''' the single effect of clearing the flag.
''' </summary>
Public Class Licence

#Region "Dll extern method declarations"
    'void setVer(float version);
    <DllImport("licence.dll", EntryPoint:="setVer", CharSet:=CharSet.Auto, SetLastError:=True, CallingConvention:=CallingConvention.Winapi)>
    Private Shared Sub dll_setVer(ByVal version As Single)
    End Sub

    'int grabProduct(TProduct product);
    <DllImport("licence.dll", EntryPoint:="grabProduct", CharSet:=CharSet.Auto, SetLastError:=True, CallingConvention:=CallingConvention.Winapi)>
    Private Shared Function dll_grabProduct(ByVal product As TProduct) As Integer
    End Function

    'int test(TFeature feature);
    <DllImport("licence.dll", EntryPoint:="test", CharSet:=CharSet.Auto, SetLastError:=True, CallingConvention:=CallingConvention.Winapi)>
    Private Shared Function dll_test(ByVal feature As TFeature) As Integer
    End Function

    'int userTest(TFeature feature);
    <DllImport("licence.dll", EntryPoint:="userTest", CharSet:=CharSet.Auto, SetLastError:=True, CallingConvention:=CallingConvention.Winapi)>
    Private Shared Function dll_userTest(ByVal feature As TFeature) As Integer
    End Function

    'int release(TFeature feature);
    <DllImport("licence.dll", EntryPoint:="release", CharSet:=CharSet.Auto, SetLastError:=True, CallingConvention:=CallingConvention.Winapi)>
    Private Shared Function dll_release(ByVal feature As TFeature) As Integer
    End Function

    'int lastError();
    <DllImport("licence.dll", EntryPoint:="lastError", CharSet:=CharSet.Auto, SetLastError:=True, CallingConvention:=CallingConvention.Winapi)>
    Private Shared Function dll_lastError() As Integer
    End Function

    'const char * lastErrorString();
    <DllImport("licence.dll", EntryPoint:="lastErrorString", CharSet:=CharSet.Auto, SetLastError:=True, CallingConvention:=CallingConvention.Winapi)>
    Private Shared Function dll_lastErrorString() As String
    End Function

    'const char * products();
    <DllImport("licence.dll", EntryPoint:="products", CharSet:=CharSet.Auto, SetLastError:=True, CallingConvention:=CallingConvention.Winapi)>
    Private Shared Function dll_Products() As String
    End Function

    'const char * licenceCustomer();
    <DllImport("licence.dll", EntryPoint:="licenceCustomer", CharSet:=CharSet.Auto, SetLastError:=True, CallingConvention:=CallingConvention.Winapi)>
    Private Shared Function dll_Customer() As String
    End Function

    'const char * licenceContract();
    <DllImport("licence.dll", EntryPoint:="licenceContract", CharSet:=CharSet.Auto, SetLastError:=True, CallingConvention:=CallingConvention.Winapi)>
    Private Shared Function dll_Contract() As String
    End Function

    'const char * licenceServer();
    <DllImport("licence.dll", EntryPoint:="licenceServer", CharSet:=CharSet.Auto, SetLastError:=True, CallingConvention:=CallingConvention.Winapi)>
    Private Shared Function dll_Server() As String
    End Function

    'const char * licenceExpiry();
    <DllImport("licence.dll", EntryPoint:="licenceExpiry", CharSet:=CharSet.Auto, SetLastError:=True, CallingConvention:=CallingConvention.Winapi)>
    Private Shared Function dll_Expiry() As String
    End Function
#End Region

    Public Sub New()
        ' Constructing any Licence object discards a grab recorded by any other caller.
        hasProdLic = False
    End Sub

#Region "Private methods"
    ''' <summary>
    ''' Each getter starts from an empty string, so when the native call throws, for example because
    ''' licence.dll or the entry point cannot be loaded, the exception is logged and an empty string
    ''' is returned.
    ''' </summary>
    Private Shared Function GetFeatures() As String
        GetFeatures = ""
        Try
            GetFeatures = dll_Products()
        Catch ex As Exception
            LogFile.WriteLog("Get features: " + ex.ToString())
        End Try
    End Function

    Private Shared Function GetCustomer() As String
        GetCustomer = ""
        Try
            GetCustomer = dll_Customer()
        Catch ex As Exception
            LogFile.WriteLog("Get customer: " + ex.ToString())
        End Try
    End Function

    Private Shared Function GetContract() As String
        GetContract = ""
        Try
            GetContract = dll_Contract()
        Catch ex As Exception
            LogFile.WriteLog("Get contract: " + ex.ToString())
        End Try
    End Function

    Private Shared Function GetServer() As String
        GetServer = ""
        Try
            GetServer = dll_Server()
        Catch ex As Exception
            LogFile.WriteLog("Get server: " + ex.ToString())
        End Try
    End Function

    Private Shared Function GetExpiry() As String
        GetExpiry = ""
        Try
            GetExpiry = dll_Expiry()
        Catch ex As Exception
            LogFile.WriteLog("Get expiry: " + ex.ToString())
        End Try
    End Function

    Private Shared Function GrabProduct(ByVal product As TProduct) As Boolean
        Dim retValue As Boolean = False
        Try
            LogFile.WriteLog("Grab product: " + product.ToString())
            ' The Integer result is converted to Boolean: any nonzero value counts as a successful
            ' grab, zero as failure.
            If dll_grabProduct(product) Then
                retValue = True
                LogFile.WriteLog("Grab Product OK")
            Else
                retValue = False
                LogFile.WriteLog("Grab Product FAIL")
            End If
        Catch ex As Exception
            LogFile.WriteLog("Cannot grab product: " + ex.ToString)
            retValue = False
        End Try
        ' Returns the result of the grab
        hasProdLic = retValue
        ' The outcome always overwrites the Shared flag, so a failed or throwing grab also clears
        ' a licence recorded by an earlier grab.
        Return (hasProdLic)
    End Function

    Private Shared Function SetVersion(ByVal version As Single) As Boolean
        Try
            ' setVer returns nothing, so success only means the call did not throw; the log prints
            ' the Shared verSng, which is the value Lock passes in.
            dll_setVer(version)
            LogFile.WriteLog("SetVersion: Licence set version OK: " + verSng.ToString("n1"))
            Return True
        Catch ex As Exception
            LogFile.WriteLog("SetVersion: Licence version could not be set: " + verSng.ToString("n1"))
            LogFile.WriteLog(ex.ToString())
            Return False
        End Try
    End Function

    Private Shared Function Test(ByVal feature As TFeature) As Boolean
        Dim retValue As Boolean = False
        Try
            LogFile.WriteLog("Test feature: " + feature.ToString)
            ' Without a recorded grab the library is never asked and the test fails; with one, a
            ' zero native result means failure and any other value success.
            If hasProdLic Then
                LogFile.WriteLog("Test feature enter: " + feature.ToString)
                If dll_test(feature) = 0 Then
                    retValue = False
                    LogFile.WriteLog("Test feature " + feature.ToString() + " FAIL")
                Else
                    retValue = True
                End If
            End If
            If retValue Then
                LogFile.WriteLog("Licence feature test ok: " + feature.ToString())
            Else
                LogFile.WriteLog("Licence feature test FAIL: " + feature.ToString())
            End If
        Catch ex As Exception
            LogFile.WriteLog("No checkin for licence feature: " + feature.ToString())
            LogFile.WriteLog(ex.ToString)
        End Try
        Return retValue
    End Function

    Private Shared Function UserTest(ByVal feature As TFeature) As Boolean
        Dim retValue As Boolean = False
        Try
            ' Same gate as Test: no native call unless a grab is recorded, any nonzero result
            ' passes, and exceptions give False.
            If hasProdLic Then
                If dll_userTest(feature) <> 0 Then
                    retValue = True
                End If
            End If
            LogFile.WriteLog("Licence user test ckeckin ok: " + feature.ToString)
        Catch ex As Exception
            LogFile.WriteLog("Licence Failed user test: " + feature.ToString)
            LogFile.WriteLog(ex.ToString)
        End Try
        Return retValue
    End Function

    Private Shared Function Release(ByVal feature As TFeature) As Boolean
        Try
            Dim iLicenceResult As Integer = 0
            ' The native code is only logged; whatever release returns, callers see True unless an
            ' exception occurred.
            iLicenceResult = dll_release(feature)
            LogFile.WriteLog("Release: License release OK: " + feature.ToString + " res: " & iLicenceResult)
            Return True
        Catch ex As Exception
            LogFile.WriteLog("Could not release licence: " + feature.ToString)
            LogFile.WriteLog(ex.ToString)
            Return False
        End Try
    End Function

    Private Shared Function LastError() As Integer
        ' No exception handling here, so a failure reaching the library propagates to the caller,
        ' and from Grab_Licence up to Lock's catch.
        Return dll_lastError()
    End Function
#End Region

#Region "Public methods "
    ''' <summary>
    ''' True after a successful GrabProduct or when Grab_Licence accepts the licence; False after a
    ''' failed grab, a construction or a full ReleaseFlexLM. Unlock never changes it.
    ''' </summary>
    Private Shared hasProdLic As Boolean

    Public Shared verSng As Single

    'Locks the licence for the given product before analysis
    Public Shared Function Lock(ByVal product As String, ByVal isAnalysing As Boolean) As Boolean
        ' When isAnalysing is False nothing is locked and True is returned at once. Otherwise the
        ' result says whether the chosen branch obtained the licence, and any exception, including
        ' one from parsing the name or changing directory, yields False.
        Dim isLocked As Boolean = False
        Try
            Dim prod As Integer
            Dim binFolder As String
            ' A version that cannot be derived becomes 0 rather than an error, and that 0 is still
            ' passed to the library.
            verSng = GetSingleVer(product)
            ' Enum.Parse matches the name against TProduct member names case-sensitively and
            ' throws for an unknown name, which the catch turns into False.
            prod = [Enum].Parse(GetType(TProduct), product)
            binFolder = VSObvitorEnv.getProductPath(product) + "bin\"
            ' The working directory is process-wide and is among the places Windows searches when
            ' loading licence.dll; it is switched before the first native call, and a missing
            ' folder throws here.
            Directory.SetCurrentDirectory(binFolder)
            LogFile.WriteLog("Lock: Lock license: " + binFolder + " " + product + verSng.ToString("n1") + " isAnalysing: " + isAnalysing.ToString())
            'Licence mode - Concurrent/Reprise or Hasp/Flexlock
            If isAnalysing Then
                ' isReprise also needs the licence tool file to exist, so the same version string
                ' takes the other branch on a machine without that tool.
                If isReprise(product) Then
                    'Grab license for reprise
                    If SetVersion(verSng) Then
                        ' Grab_Licence returns nothing, so its outcome is read back from the
                        ' Shared flag; the flag can be True even though the PARSER test failed,
                        ' when the licence tool was started instead.
                        Grab_Licence(product)
                        If VSCommonLib.Licence.hasProdLic Then
                            isLocked = True
                            LogFile.WriteLog("Lock: License Reprise locked OK")
                        Else
                            LogFile.WriteLog("Lock: License Reprise locked FAIL")
                        End If
                    Else
                        isLocked = False
                    End If
                Else
                    ' flexLM lock
                    If SetVersion(verSng) And GrabProduct(prod) Then
                        If Test(TFeature.PARSER_ENABLER) Then
                            LogFile.WriteLog("Lock: License Flex locked OK")
                            isLocked = True
                        Else
                            isLocked = False
                            LogFile.WriteLog("Lock: Licence Flex locked FAIL")
                        End If
                    Else
                        isLocked = False
                    End If
                End If
            Else
                isLocked = True
            End If

        Catch ex As Exception
            LogFile.WriteLog(ex.ToString())
            isLocked = False
        End Try
        Return isLocked
    End Function

    Private Shared Function LastErrorString() As String
        LastErrorString = ""
        Try
            ' If the marshalled string is Nothing, ToString throws and the catch leaves the empty
            ' string.
            LastErrorString = dll_lastErrorString().ToString()
        Catch ex As Exception
            LogFile.WriteLog("Get last error string: " + ex.ToString())
        End Try
    End Function

    'This method return a value for each product
    Private Shared Function GetSingleVer(ByVal product As String) As Single
        ' Keeps the version text up to its first dot, then only the digits right after it.
        ' Example: "8.1.2 R" has its dot at index 1, so '8' and '.' are copied, '1' is a digit,
        ' and the second '.' ends the loop, giving "8.1" and 8.1. With no dot, indexPoint is -1,
        ' so only the leading digits are kept: "9R" gives 9.
        Try
            Dim c() As Char
            Dim strVer As String = Nothing
            Dim indexPoint As Integer
            Dim strInitVer As String = Nothing

            ' Only an exact, case-sensitive match selects Get_QACVersion; every other name reads
            ' Get_QACPPVersion.
            If "QAC".Equals(product) Then
                strVer = VSObvitorEnv.Get_QACVersion()
            Else
                strVer = VSObvitorEnv.Get_QACPPVersion()
            End If

            indexPoint = strVer.IndexOf(".")
            'convert a string to a char array
            c = strVer.ToCharArray()

            Dim i As Integer = 0
            ' Loop through all characters in array and check for digits and points.
            For i = 0 To c.Length - 1
                ' Characters before and at the dot are copied unchecked, so "V8.1" reaches
                ' Convert.ToSingle, fails to parse and ends as 0.
                If (i > indexPoint) Then
                    If Char.IsDigit(c(i)) Then
                        strInitVer = strInitVer + c(i)
                    Else
                        Exit For
                    End If
                Else
                    strInitVer = strInitVer + c(i)
                End If
            Next
            ' Set string value of version (x.y) and remove blanks
            Dim nfi As System.Globalization.NumberFormatInfo
            ' User overrides are off and the decimal separator is forced to a dot, so parsing
            ' ignores the machine's regional settings.
            Dim ci As New System.Globalization.CultureInfo("en-GB", False)

            ' Get a reference to NumberFormatInfo associated with this culture.
            nfi = ci.NumberFormat

            ' Change the Decimal Separator to Period
            nfi.NumberDecimalSeparator = "."

            ' If nothing was collected, strInitVer is still Nothing and Convert.ToSingle returns
            ' 0. Both paths also write the Shared verSng.
            verSng = Convert.ToSingle(strInitVer, nfi)
            Return verSng
        Catch ex As Exception
            LogFile.WriteLog(ex.ToString())
            verSng = 0
            Return verSng
        End Try
    End Function

    Public Shared Sub Grab_Licence(ByVal product As String)
        Dim prod As Integer
        ' Parsed outside any Try, so an unknown product name throws to the caller.
        prod = [Enum].Parse(GetType(TProduct), product)

        LogFile.WriteLog("Grab_Licence enter")
        ' A failed grab shows the native error code in a modal message box and leaves the flag
        ' False.
        If Not GrabProduct(prod) Then
            Dim errorCode As Integer = LastError()
            MessageBox.Show(("Grab_Licence: Cannot grab a licence!" + vbCr & vbLf & "Error: ") & errorCode, VsUtills.VsMessage, MessageBoxButtons.OK, MessageBoxIcon.Error)
            hasProdLic = False
            Return
        End If

        LogFile.WriteLog("Grab_Licence enter TEST")
        ' Test reaches the library only because GrabProduct has just set the flag.
        If Not Test(TFeature.PARSER) Then
            Dim errorCode As Integer = LastError()
            LogFile.WriteLog("Grab_Licence: Cannot test PARSER feature. Error: " & errorCode)
            Dim licenceToolPath As String
            ' This is the path isReprise checks, so on Lock's isReprise branch the file was found
            ' moments earlier.
            licenceToolPath = VSObvitorEnv.getProductPath(product) + "bin\" + My.Resources.licenceTool
            If File.Exists(licenceToolPath) Then
                Dim p As New Process
                p.StartInfo.FileName = licenceToolPath
                p.StartInfo.UseShellExecute = False
                p.StartInfo.CreateNoWindow = True
                p.StartInfo.RedirectStandardOutput = True
                p.StartInfo.WindowStyle = ProcessWindowStyle.Normal
                ' The tool is not waited on; the flag becomes True at once, so callers treat the
                ' licence as held while the tool runs.
                p.Start()
                LogFile.WriteLog("Grab_Licence: ELRIFENToolLicence GUI started OK.")
                hasProdLic = True
            Else
                LogFile.WriteLog("Grab_Licence: ELRIFEN Licence tool executable cannot be found on " + licenceToolPath)
                hasProdLic = False
            End If
        Else
            LogFile.WriteLog("Grab_Licence reprise: test feature : PARSER OK")
            hasProdLic = True
        End If
    End Sub

    Public Shared Function Unlock(ByVal product As String, ByVal isAnalysing As Boolean) As Boolean
        Dim unlockStatus As Boolean = False
        Try
            ' Releases only when no analysis runs and a grab is recorded; otherwise False is
            ' returned without a native call.
            If Not isAnalysing And VSCommonLib.Licence.hasProdLic Then
                If isReprise(product) Then
                    ' Both releases always run, as And does not short-circuit; the pair fails only
                    ' if one of them threw.
                    If Release(TFeature.PARSER) And Release(TFeature.ROOT) Then
                        LogFile.WriteLog("Licence Reprise> Unlock OK: " + TFeature.PARSER.ToString)
                        unlockStatus = True
                    Else
                        LogFile.WriteLog("Licence Reprise> Cannot Unlock: " + TFeature.PARSER.ToString)
                        unlockStatus = False
                    End If
                Else
                    If Release(TFeature.PARSER_ENABLER) Then
                        LogFile.WriteLog("Licence Flex> Unlock OK: " + TFeature.PARSER_ENABLER.ToString)
                        unlockStatus = True
                    Else
                        LogFile.WriteLog("Licence Flex> Cannot Unlock: " + TFeature.PARSER_ENABLER.ToString)
                        unlockStatus = False
                    End If
                End If
            End If
        Catch ex As Exception
            LogFile.WriteLog(ex.ToString)
            unlockStatus = False
            Return unlockStatus
        End Try
        Return unlockStatus
    End Function

    Public Shared Function ReleaseFlexLM(ByVal isAnalysing As Boolean, Optional ByVal onCloseAddin As Boolean = False) As Boolean
        Dim GUIproduct As String = Nothing
        Dim bothProd As Boolean = False
        Dim ifThen As Boolean = False
        Dim output As String
        Dim QACversion As String = VSObvitorEnv.Get_QACVersion()
        Dim QACPPversion As String = VSObvitorEnv.Get_QACPPVersion()
        output = vbCr & vbLf & VsUtills.VsMessage() & vbCr & vbLf & "Info: The license has been released"
        Dim wasReleased As Boolean = False
        Try
            ' GUIproduct is set only when exactly one version is non-empty and that product's bin
            ' folder exists, which then becomes the working directory.
            If Not String.IsNullOrEmpty(QACversion) And Not String.IsNullOrEmpty(QACPPversion) Then
                bothProd = True
            ElseIf Not String.IsNullOrEmpty(QACversion) Then
                Dim binFolder As String = VSObvitorEnv.getProductPath("QAC") + "bin\"
                If Directory.Exists(binFolder) Then
                    Directory.SetCurrentDirectory(binFolder)
                    GUIproduct = "QAC"
                End If
            Else
                Dim binFolder As String = VSObvitorEnv.getProductPath("QACPP") + "bin\"
                If Directory.Exists(binFolder) Then
                    Directory.SetCurrentDirectory(binFolder)
                    GUIproduct = "QACPP"
                End If
            End If
            ' Release needs no analysis running and a product chosen above; in every other case
            ' this logs and returns False.
            If Not isAnalysing And Not String.IsNullOrEmpty(GUIproduct) Then
                If Licence.hasProdLic Then
                    ' All seven features are released whatever earlier calls returned, since And
                    ' evaluates every operand; the chain is False only if some Release caught an
                    ' exception.
                    If Release(TFeature.PARSER) _
                    And Release(TFeature.PARSER_ENABLER) _
                    And Release(TFeature.ERRDSP) _
                    And Release(TFeature.MESSAGE_BROWSER) _
                    And Release(TFeature.PRJDSP) _
                    And Release(TFeature.GUI) _
                    And Release(TFeature.ROOT) Then

                        ' Cleared only after a complete release, so a failed chain leaves the
                        ' licence recorded as held.
                        Licence.hasProdLic = False
                        ' onCloseAddin only suppresses the output pane messages; the release is
                        ' the same.
                        If Not onCloseAddin Then
                            If bothProd Then
                                VSOutputMessages.WriteToQAPane("QAC Output", output, False)
                                LogFile.WriteLog("Release QAC license")
                                VSOutputMessages.WriteToQAPane("QACPP Output", output, False)
                                LogFile.WriteLog("Release QAC++ license")
                            Else
                                VSOutputMessages.WriteToQAPane(GUIproduct & " Output", output, False)
                                LogFile.WriteLog("Release " & GUIproduct & " license")
                            End If
                        End If
                        LogFile.WriteLog("Release license: OK")
                        wasReleased = True
                    Else
                        LogFile.WriteLog("Cannot release license")
                        GoTo FAIL
                    End If
                Else
                    LogFile.WriteLog("Cannot release license: license server not started.")
                    wasReleased = False
                End If
            Else
                LogFile.WriteLog("Cannot release license: analysis in progress.")
                wasReleased = False
            End If
        Catch ex As Exception
            LogFile.WriteLog(ex.ToString())
            wasReleased = False
        End Try
        Return wasReleased
' ifThen is never changed from False, so this path always returns False.
FAIL:
        Return ifThen
    End Function

    Public Shared Function isReprise(ByVal product As String) As Boolean
        Dim repriseFound As Boolean = False
        Dim version As String = ""
        Dim licenceToolPath As String

        If "QAC".Equals(product) Then
            ' Upper-casing lets a lower-case r count too; a Nothing version throws here, uncaught
            ' in this function.
            version = VSObvitorEnv.Get_QACVersion().ToUpperInvariant()
        Else
            version = VSObvitorEnv.Get_QACPPVersion().ToUpperInvariant()
        End If

        licenceToolPath = VSObvitorEnv.getProductPath(product) + "bin\" + My.Resources.licenceTool
        ' Needs both the licence tool file in the product's bin folder and an R anywhere in the
        ' version, for example "8.1R"; And evaluates both sides.
        If File.Exists(licenceToolPath) And version.Contains("R") Then
            repriseFound = True
        End If
        Return repriseFound
    End Function
#End Region

End Class
