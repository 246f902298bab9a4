Imports System.Text.RegularExpressions
Imports Microsoft.VisualStudio.Shell.Interop
Imports System.Runtime.InteropServices
Imports EnvDTE
Imports Microsoft.VisualBasic

#Region "Types"
Public Enum TProduct
  ''' <summary>
  ''' UNDEF is 0, the value of any unassigned TProduct.
  ''' </summary>
  UNDEF = 0

  ' Because QAC and QAC++ are based in a common project group, INTERNAL means
  ' QAC or QAC++
  INTERNAL

  ' Something related to the GCC toolchain has failed, for now QAC++
  UTIL
  QACPP
  QAC
End Enum

Public Enum TFeature
  ''' <summary>
  ''' ROOT is 0, so an unset TFeature reads as ROOT; later members are numbered by position.
  ''' </summary>
  ROOT

  ' QAC++
  PARSER
  PARSER_ENABLER
  ERRDSP
  PRJDSP
  GUI
  MESSAGE_BROWSER
  DUMPNAMES



  ' QAC
  S101
  MISCLIENT
  MISSERVER
  DIAGLIST
  ANNSRC
  BASELINE
End Enum
#End Region
