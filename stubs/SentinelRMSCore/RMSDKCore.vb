' A stand-in for the Sentinel RMS licence client. There is no licence server to reach, so it
' refuses every request: LSRequest always throws and never grants a handle, and the queries that
' need a granted licence answer with a nonzero status. Calls that only set up or clean up answer 0.

''' <summary>The client library, with the calls that EvlaRix makes.</summary>
Public Class RMSDKCore

    Friend Const LS_NOLICENSESAVAILABLE As UInteger = 3355447302UI
    Private Const VLS_STANDALONE As String = "no-net"

    ' The refusal as the library's Integer status holds it.
    Private Shared ReadOnly NoLicenseStatus As Integer = BitConverter.ToInt32(BitConverter.GetBytes(LS_NOLICENSESAVAILABLE), 0)

    ' The server that the next request asks: "no-net" for this machine, "" for a broadcast.
    Private ContactServer As String = ""

    Public Function VLSerrorHandle(flag As Integer) As Integer
        Return 0
    End Function

    Public Function VLSinitialize() As Integer
        Return 0
    End Function

    Public Function VLSsetContactServer(server As String) As Integer
        ContactServer = server
        Return 0
    End Function

    Public Function VLSgetContactServer(server As System.Text.StringBuilder) As Integer
        server.Append(ContactServer)
        Return 0
    End Function

    Public Function VLSdisableLocalRenewal() As Integer
        Return 0
    End Function

    ''' <summary>Asks for units of a feature; always throws, naming the feature, version and whom it asked.</summary>
    Public Function LSRequest(licenseSystem As String, publisher As String, feature As String, version As String,
                              ByRef units As UInteger, comment As String, initData As Object, ByRef handle As Integer) As Integer
        Dim asked As String
        If ContactServer = VLS_STANDALONE Then
            asked = "on this machine"
        ElseIf ContactServer = "" Then
            asked = "by broadcast"
        Else
            asked = "from server " & ContactServer
        End If
        Throw New RMSException.RMSLicenseCoreException(LS_NOLICENSESAVAILABLE,
            "No license for feature " & feature & " version " & version & " is available " & asked & ".")
    End Function

    Public Function VLSgetFeatureInfo(feature As String, version As String, index As Integer, ByRef info As Structs.VLSFeatureInfo) As Integer
        Return NoLicenseStatus
    End Function

    Public Function VLSgetTrialPeriodLeft(feature As String, version As String, ByRef secondsLeft As Integer) As Integer
        Return NoLicenseStatus
    End Function

    Public Function VLSgetFeatureTimeLeftFromHandle(handle As Integer, ByRef secondsLeft As Integer) As Integer
        Return NoLicenseStatus
    End Function

    ''' <summary>Ends the session; the next request asks by broadcast unless a server is set.</summary>
    Public Function VLScleanup() As Integer
        ContactServer = ""
        Return 0
    End Function

End Class

Namespace Structs

    ''' <summary>What the library tells of a granted feature.</summary>
    Public Structure VLSFeatureInfo
        Public structSz As Integer
        Public is_standalone As Integer
        Public lic_type As Integer
        Public isCommuter As Integer
        Public vendor_info As String
        Public birth_day As Integer
        Public death_day As Integer
        Public is_node_locked As Integer
        Public cl_lock_info As String
        Public server_locking_info As String
        Public num_licenses As Integer
    End Structure

    ''' <summary>What the library tells of a virtual machine.</summary>
    Public Structure VLSVMInfo
        Public structSz As Integer
    End Structure

End Namespace

Namespace RMSException

    ''' <summary>A refusal from the library, with its error code.</summary>
    Public Class RMSLicenseCoreException
        Inherits Exception

        Private ReadOnly ErrorCode As UInteger

        Public Sub New(code As UInteger, message As String)
            MyBase.New(message)
            ErrorCode = code
        End Sub

        Public Function getErrorCode() As UInteger
            Return ErrorCode
        End Function

        Public Function getErrorMessage() As String
            Return Message
        End Function
    End Class

End Namespace
