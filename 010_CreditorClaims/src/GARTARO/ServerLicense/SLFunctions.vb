Imports System.Runtime.CompilerServices
Imports Newtonsoft.Json
Imports GARTARO.ServerLicense.Models

Namespace GARTARO.ServerLicense

    ''' <summary>
    ''' The licence server's helpers on the client. Opening a signed licence envelope takes the
    ''' server's key, which the program hides: here no envelope opens, so every licence read from
    ''' the file counts as invalid.
    ''' </summary>
    Public Class SLFunctions

        Public Shared diagnosticInfoIsSend As Boolean = False
        Public Shared UseOldRegMethod As Boolean = False

        ''' <summary>The date the licence is counted from: the machine's clock.</summary>
        Public Shared Function GetCurrentDate() As Date
            Return Date.Now
        End Function

        Public Shared Function DecryptLicenseGARTARO(ByVal license As String, ByVal signature As String) As String
            Throw New System.Security.Cryptography.CryptographicException("Подпись лицензии не подтверждена")
        End Function

        ''' <summary>A licence from the file holds while it was written no later than now and its active hours have not run out.</summary>
        Public Function IsValidLicenseFromFile(ByVal license As license_unpacked, ByVal dateRecording As Date, ByVal hoursActive As Integer, ByVal edition As String) As Boolean
            If license Is Nothing OrElse dateRecording > Date.Now Then Return False
            Return dateRecording.AddHours(hoursActive) >= Date.Now
        End Function

        ''' <summary>The program's versions (a JSON list) come from the licence server, which is not
        ''' to be had: the server refuses, so no version list is known.</summary>
        Public Function GetVersions() As String
            Return String.Empty
        End Function

    End Class

End Namespace

Namespace GARTARO.ServerLicense.Models

    ''' <summary>JSON reading and writing of the licence and service models.</summary>
    Public Module JsonFunctions

        <Extension>
        Public Function ReadFromString(Of T)(ByVal json As String) As T
            Return JsonConvert.DeserializeObject(Of T)(json)
        End Function

        <Extension>
        Public Function WriteToString(ByVal value As Object) As String
            Return JsonConvert.SerializeObject(value)
        End Function

    End Module

End Namespace
