' Maps a radio media type to a PNG image loaded from a shared folder, and to a per-type GUID that
' identifies that image. Path must be set before GetImageByRadioType is called, because each image
' file name is appended to it after a backslash. Both lookups are shared, so no instance is
' needed.
Imports System.Drawing
Imports Remote

Namespace Radio
    Public Class DefaultRadioImages
        ''' <summary>
        ''' Guid.NewGuid runs once in the shared initializers, so these IDs stay fixed within one
        ''' run but differ between runs.
        ''' </summary>
        Private Shared AM_GUID As Guid = Guid.NewGuid()
        Private Shared FM_GUID As Guid = Guid.NewGuid()
        Private Shared DAB_GUID As New Guid
        Private Shared iNET_GUID As Guid = Guid.NewGuid()
        Private Shared SIRIUS_GUID As Guid = Guid.NewGuid()
        Private Shared XM_GUID As Guid = Guid.NewGuid()
        Private Shared WX_GUID As Guid = Guid.NewGuid()

        Private Shared ImagesPath As String
        Public Shared Property Path() As String
            Get
                Return ImagesPath
            End Get
            Set(ByVal value As String)
                ImagesPath = value
            End Set
        End Property

        ''' <summary>
        ''' For example, with Path set to C:\img and the FM type, the file C:\img\FM.png is loaded.
        ''' Image.FromFile keeps the file locked until the returned Image is disposed.
        ''' </summary>
        Public Shared Function GetImageByRadioType(ByVal ByRadioType As MediaItemTypeEnum) As Image
            Dim oTmp As Exception
            Try
                Select Case ByRadioType
                    Case MediaItemTypeEnum.AM
                        Return Image.FromFile(ImagesPath & "\AM.png")
                    Case MediaItemTypeEnum.FM
                        Return Image.FromFile(ImagesPath & "\FM.png")
                    Case MediaItemTypeEnum.DAB
                        Return Image.FromFile(ImagesPath & "\DAB.png")
                    Case MediaItemTypeEnum.iNetRadio
                        Return Image.FromFile(ImagesPath & "\iNET.png")
                    Case MediaItemTypeEnum.Sirius
                        Return Image.FromFile(ImagesPath & "\Sirius.png")
                    Case MediaItemTypeEnum.WX
                        Return Image.FromFile(ImagesPath & "\WX.png")
                    Case MediaItemTypeEnum.XM
                        Return Image.FromFile(ImagesPath & "\XM.png")
                End Select
            Catch ex As Exception
                oTmp = ex
            End Try
            Return Nothing
        End Function

        ''' <summary>
        ''' Types with no case return Nothing, which for the Guid structure is its default value.
        ''' </summary>
        Public Shared Function GetImageIDByRadioType(ByVal ByRadioType As MediaItemTypeEnum) As System.Guid
            Select Case ByRadioType
                Case MediaItemTypeEnum.AM
                    Return AM_GUID
                Case MediaItemTypeEnum.FM
                    Return FM_GUID
                Case MediaItemTypeEnum.iNetRadio
                    Return iNET_GUID
                Case MediaItemTypeEnum.Sirius
                    Return SIRIUS_GUID
                Case MediaItemTypeEnum.WX
                    Return WX_GUID
                Case MediaItemTypeEnum.XM
                    Return XM_GUID
                Case Else
                    Return Nothing
            End Select
        End Function

    End Class
End Namespace
