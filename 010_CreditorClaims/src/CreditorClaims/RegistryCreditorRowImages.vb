' Draws a state icon in the creditor name cell. LoadImage reads the _registry_state of the
' creditor row behind the cell and returns one of four images. Each image is loaded from IconList
' on first use and cached in this viewer instance.
Namespace CreditorClaims
Public Class RegistryCreditorRowImages
    Inherits GALRIRIX.GARTARO.UIBase.ViewRowImageBase

    ''' <summary>
    ''' Filled lazily by the properties below; each new viewer, as LoadInterface creates, starts
    ''' with all four empty.
    ''' </summary>
    Private m_imageArchive As Image
    Private m_imageDeleted As Image
    Private m_imageStoped As Image
    Private m_imageMoved As Image

    Public ReadOnly Property ImgArchive() As Image
        Get
            ' Loaded once; if GetImage returns Nothing, the load is retried on the next read.
            If m_imageArchive Is Nothing Then
                m_imageArchive = GALRIRIX.GARTARO.UIBase.IconList.GetImage("archive.png")
            End If
            Return m_imageArchive
        End Get
    End Property

    Public ReadOnly Property ImgDeleted() As Image
        Get
            If m_imageDeleted Is Nothing Then
                m_imageDeleted = GALRIRIX.GARTARO.UIBase.IconList.GetImage("deleted.png")
            End If
            Return m_imageDeleted
        End Get
    End Property

    Public ReadOnly Property ImgStoped() As Image
        Get
            If m_imageStoped Is Nothing Then
                m_imageStoped = GALRIRIX.GARTARO.UIBase.IconList.GetImage("stoped.png")
            End If
            Return m_imageStoped
        End Get
    End Property

    Public ReadOnly Property ImgMoved() As Image
        Get
            If m_imageMoved Is Nothing Then
                m_imageMoved = GALRIRIX.GARTARO.UIBase.IconList.GetImage("moved.png")
            End If
            Return m_imageMoved
        End Get
    End Property

    Protected Overrides Function LoadImage(ByVal oCell As Xceed.Grid.Cell) As System.Drawing.Image
        ' The creditor is the row the grid row is bound to, whatever the grid's sorting or grouping.
        Dim cell_row As Xceed.Grid.DataRow = CType(oCell.ParentRow, Xceed.Grid.DataRow)

        Dim cred As GALRIRIX.GARTARO.Data.CreditorRegistryDS.CreditorRegistryRow = CType(CType(cell_row.SourceObject, DataRowView).Row, _
         GALRIRIX.GARTARO.Data.CreditorRegistryDS.CreditorRegistryRow)

        ' States 1 to 4 map to the stopped, deleted, archive and moved images; state 0 or any
        ' other value returns Nothing.
        Select Case cred._registry_state
            Case 1 : Return ImgStoped     'Приостановленные
            Case 2 : Return ImgDeleted     'Удаленные из реестра
            Case 3 : Return ImgArchive
            Case 4 : Return ImgMoved     'Перенесенные в другой реестр
            Case Else : Return Nothing
        End Select

    End Function

End Class
End Namespace
