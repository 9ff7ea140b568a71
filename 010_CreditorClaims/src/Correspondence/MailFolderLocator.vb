' Works out where a case's correspondence files live on disk for each mail type. It also finds or
' creates a subfolder named after a document GUID. GetMailFolderPath starts from the case's
' correspondence folder and adds a fixed subfolder name for the mail type. GetOrCreateMailFolder
' builds on that path to find the document folder, and creates it only when the caller asks.
Imports System.IO
Imports GALRIRIX.GARTARO.Data.BO

Namespace Correspondence

    Public Class MailFolderLocator


#Region " Correspondence "

        ''' <summary>
        ''' Two enum values share the incoming folder and two share the outgoing folder. Any mail
        ''' type not listed returns an empty string instead of a path.
        ''' </summary>
        Public Shared Function GetMailFolderPath(case_id As Guid, docInTypeID As GALRIRIX.GARTARO.Data.DBCommon.MailTypeEnum) As String
            Dim curCorrespondenceFolder = FileStorageBO.CreateCorespondenceFolder(case_id, Nothing)
            Select Case docInTypeID
                Case GALRIRIX.GARTARO.Data.DBCommon.MailTypeEnum.Recieved, GALRIRIX.GARTARO.Data.DBCommon.MailTypeEnum.MailIn : Return Path.Combine(curCorrespondenceFolder, "Входящие")
                Case GALRIRIX.GARTARO.Data.DBCommon.MailTypeEnum.Sent, GALRIRIX.GARTARO.Data.DBCommon.MailTypeEnum.MailOut : Return Path.Combine(curCorrespondenceFolder, "Исходящие")
                Case GALRIRIX.GARTARO.Data.DBCommon.MailTypeEnum.Contract : Return Path.Combine(curCorrespondenceFolder, "Договоры")
                Case GALRIRIX.GARTARO.Data.DBCommon.MailTypeEnum.Bill : Return Path.Combine(curCorrespondenceFolder, "Приказы")
                Case GALRIRIX.GARTARO.Data.DBCommon.MailTypeEnum.Other : Return Path.Combine(curCorrespondenceFolder, "Прочие")
                Case Else : Return String.Empty
            End Select
        End Function


        ''' <summary>
        ''' Returns the folder named after docOutId inside the mail-type folder. When it is missing,
        ''' the folder (and the mail-type folder above it) is created only if createMissing is True; otherwise an
        ''' empty string is returned.
        ''' </summary>
        Public Shared Function GetOrCreateMailFolder(case_id As Guid, docOutId As Guid, docInTypeID As GALRIRIX.GARTARO.Data.DBCommon.MailTypeEnum, createMissing As Boolean) As String
            ' For an unlisted mail type, the empty path reaches the DirectoryInfo constructor,
            ' which rejects an empty string with an exception.
            Dim docInPath As String = GetMailFolderPath(case_id, docInTypeID)
            Dim documentsDI As New DirectoryInfo(docInPath)
            Dim docOutPath As String = String.Empty

            ' GetDirectories treats the GUID text as a search pattern, and GUID text has no
            ' wildcards. The name comparison then keeps only an exact match. If the mail-type
            ' folder is missing, the search is skipped and the result is Nothing.
            Dim docOutDI = If(documentsDI.Exists, documentsDI.GetDirectories(docOutId.ToString).FirstOrDefault(Function(di) di.Name = docOutId.ToString), Nothing)
            If docOutDI Is Nothing Then
                If createMissing Then
                    documentsDI.CreateSubdirectory(docOutId.ToString)
                    docOutPath = Path.Combine(docInPath, docOutId.ToString)
                Else
                    docOutPath = String.Empty
                End If
            Else
                docOutPath = docOutDI.FullName
            End If
            Return docOutPath
        End Function

#End Region

    End Class

End Namespace
